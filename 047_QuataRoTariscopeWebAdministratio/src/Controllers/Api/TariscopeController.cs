/*
 * Serves read-only product information over a web API under api/tariscope: application version,
 * database schema version, release build date, license serial, edition, and a summary that
 * combines all of them. Each item has a bare route and a route with a {type} segment; the xml type
 * returns the object passed through Serializer.ToXml, and any other type returns the object itself
 * for the configured output formatters. Private Get methods build the payloads, so both routes of
 * an item always return the same data.
 */
using System;
using System.Globalization;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Settings;
using TariscopeVersion = QuataRo.Tariscope.WebAdministration.Models.Api.TariscopeVersion;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class TariscopeController : BaseApiController
    {
        private readonly LicenseService licenseService;

        public TariscopeController(LicenseService licenseService, IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            this.licenseService = licenseService;
        }

        /// <summary>
        /// The Api attribute names the permission-style key shared by both routes of this item.
        /// </summary>
        [Api("tariscope.version")]
        [HttpGet("version")]
        public IActionResult Version()
        {
            return Ok(GetVersion());
        }

        /// <summary>
        /// The type value always comes from the route segment here, because the route template
        /// requires it.
        /// </summary>
        [Api("tariscope.version")]
        [HttpGet("version/{type}")]
        public IActionResult Version(OutputType type = OutputType.json)
        {
            TariscopeVersion version = GetVersion();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(version));
            }
            return Ok(version);
        }

        [NonAction]
        private TariscopeVersion GetVersion()
        {
            return new TariscopeVersion { version = CurrentVersion.Version };
        }

        [Api("tariscope.database")]
        [HttpGet("database")]
        public IActionResult Database()
        {
            return Ok(GetDatabase());
        }

        [Api("tariscope.database")]
        [HttpGet("database/{type}")]
        public IActionResult Database(OutputType type = OutputType.json)
        {
            TariscopeVersion database = GetDatabase();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(database));
            }
            return Ok(database);
        }

        [NonAction]
        private TariscopeVersion GetDatabase()
        {
            // A new connection is taken from the settings for each call and disposed by the using
            // block after the "version" property is read.
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return new TariscopeVersion { version = QuataRo.Tariscope.DAL.Properties.GetProperty(connection, "version") };
            }
        }

        [Api("tariscope.build")]
        [HttpGet("build")]
        public IActionResult Build()
        {
            return Ok(GetBuild());
        }

        [Api("tariscope.build")]
        [HttpGet("build/{type}")]
        public IActionResult Build(OutputType type = OutputType.json)
        {
            TariscopeBuild build = GetBuild();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(build));
            }
            return Ok(build);
        }

        [NonAction]
        private TariscopeBuild GetBuild()
        {
            // CurrentVersion.Release must be exactly eight digits in yyyyMMdd form, or ParseExact
            // throws FormatException. The "o" format then yields midnight of that day with seven
            // fractional-second digits and no offset, since the parsed value has unspecified kind.
            return new TariscopeBuild
            {
                date = DateTime.ParseExact(CurrentVersion.Release, "yyyyMMdd", CultureInfo.InvariantCulture).ToString("o")
            };
        }

        [Api("tariscope.serial")]
        [HttpGet("serial")]
        public async Task<IActionResult> Serial()
        {
            TariscopeSerialNumber serial = await GetSerial();
            return Ok(serial);
        }

        [Api("tariscope.serial")]
        [HttpGet("serial/{type}")]
        public async Task<IActionResult> Serial(OutputType type = OutputType.json)
        {
            TariscopeSerialNumber serial = await GetSerial();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(serial));
            }
            return Ok(serial);
        }

        [NonAction]
        private async Task<TariscopeSerialNumber> GetSerial()
        {
            TariscopeSerialNumber serial = new TariscopeSerialNumber();
            // The serial comes from the license service on every request; nothing is cached here.
            serial.serial = await licenseService.SerialKey();
            return serial;
        }

        [Api("tariscope.edition")]
        [HttpGet("edition")]
        public async Task<IActionResult> Edition()
        {
            TariscopeEdition edition = await GetEdition();
            return Ok(edition);
        }

        [Api("tariscope.edition")]
        [HttpGet("edition/{type}")]
        public async Task<IActionResult> Edition(OutputType type = OutputType.json)
        {
            TariscopeEdition edition = await GetEdition();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(edition));
            }
            return Ok(edition);
        }

        [NonAction]
        private async Task<TariscopeEdition> GetEdition()
        {
            TariscopeEdition edition = new TariscopeEdition();
            bool isProvider = await licenseService.IsProvider();
            // Any license that is not a provider license is reported as "enterprise".
            edition.edition = isProvider ? "provider" : "enterprise";
            return edition;
        }

        [Api("tariscope.summary")]
        [HttpGet("summary")]
        public async Task<IActionResult> Summary()
        {
            TariscopeSummary summary = await GetSummary();
            return Ok(summary);
        }

        [Api("tariscope.summary")]
        [HttpGet("summary/{type}")]
        public async Task<IActionResult> Summary(OutputType type = OutputType.json)
        {
            TariscopeSummary summary = await GetSummary();
            if (type == OutputType.xml)
            {
                return Ok(Serializer.ToXml(summary));
            }
            return Ok(summary);
        }

        [NonAction]
        private async Task<TariscopeSummary> GetSummary()
        {
            // The license info is fetched in a single call and supplies both the edition and the
            // serial. The release date, database version and application version are built the
            // same way as in GetBuild, GetDatabase and GetVersion, so the summary stays consistent
            // with the single-item endpoints.
            TariscopeInfo info = await licenseService.GetInfoAsync();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return new TariscopeSummary
                {
                    edition = info.IsProvider ? "provider" : "enterprise",
                    serial = info.SerialKey,
                    release_date = DateTime.ParseExact(CurrentVersion.Release, "yyyyMMdd", CultureInfo.InvariantCulture).ToString("o"),
                    tariscope_database = QuataRo.Tariscope.DAL.Properties.GetProperty(connection, "version"),
                    tariscope_version = CurrentVersion.Version
                };
            }
        }
    }
}
