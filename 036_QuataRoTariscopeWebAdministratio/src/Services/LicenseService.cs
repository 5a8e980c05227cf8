/*
 * Reads the license through TariscopeLicenseController and flattens it into a TariscopeInfo kept
 * in the distributed cache for ten minutes; the query methods answer from that copy. It also
 * writes activation request files and uploads them when InternetCheckerService reports online.
 * After a successful upload it starts a lookup keyed by a fresh GUID. An OnActivated event
 * rebuilds the cached info, so a new key is seen before expiry.
 */
using System;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Xml;
using Microsoft.Extensions.Caching.Distributed;
using QuataRo.Tariscope.WebAdministration.License.Core;
using QuataRo.Tariscope.WebAdministration.License.Enums;
using QuataRo.Tariscope.WebAdministration.License.Events;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.Share.Extensions;

namespace QuataRo.Tariscope.WebAdministration.License.Services
{
	public class LicenseService
	{
		private const string TARISCOPE_INFO_CACHE_KEY = "tariscopeinfokey";
        private readonly IDistributedCache Cache;
        private readonly HardwareIdentityService hardwareIdentityService;

        public LicenseService(IDistributedCache Cache,HardwareIdentityService hardwareIdentityService)
		{
			this.Cache = Cache;
            this.hardwareIdentityService = hardwareIdentityService;
            // Subscribes to a static event, so each instance adds its own handler that refreshes
            // the cache.
            ActivationLookuper.OnActivated += ActivationLookuperOnActivated;
		}

		public async Task<TariscopeInfo> GetInfoAsync()
		{
            TariscopeInfo info;
            info = await Cache.Get<TariscopeInfo>(TARISCOPE_INFO_CACHE_KEY);
			// On a miss the key is read synchronously and stored with a ten-minute absolute
			// expiry, after which the next call reloads it.
			if (info == null)
			{
				info = LoadInfoAsync();
                await Cache.Set(TARISCOPE_INFO_CACHE_KEY, info, new DistributedCacheEntryOptions { AbsoluteExpiration = DateTimeOffset.Now.AddMinutes(10) });
			}
			return info;

		}
		public async Task<string> SerialKey() => (await GetInfoAsync()).SerialKey;
		public async Task<bool> IsProvider() => (await GetInfoAsync()).IsProvider;
        public async Task<bool> IsTrial() => (await GetInfoAsync()).IsTrial;
        public async Task<bool> IsFraudIncluded() => (await GetInfoAsync()).FraudIncluded;
		/// <summary>
		/// Exact, case-sensitive match on "yes"; any other value, including null, gives false.
		/// </summary>
		public async Task<bool> IsRestrict() => (await GetInfoAsync()).RestrictKey == "yes";
		public async Task<bool> IsValid() => (await GetInfoAsync()).IsValid;
		public async Task<bool> HasSupport() => (await GetInfoAsync()).SupportTo < DateTime.Now;
		public async Task<int> AbonentsAmount() => (await GetInfoAsync()).AbonentsAmount;
		public async Task<DateTime> ValidTo() => (await GetInfoAsync()).ValidTo;
		public async Task UpdateCache()
		{
			TariscopeInfo info = LoadInfoAsync();			
            await Cache.Set(TARISCOPE_INFO_CACHE_KEY, info, new DistributedCacheEntryOptions { AbsoluteExpiration = DateTimeOffset.Now.AddMinutes(10) });
		}

		public SendRequestResult SendRequest(ActivationRequest Request)
		{
			SendRequestResult ret = new SendRequestResult();
			string RequestID = GenerateRequestID();
			string rkfile = CreateRKFile(Request, RequestID);

			ret.IsOK = false;
			ret.RKFilePath = rkfile;
			// Offline, pending or updating states skip the upload, leaving IsOK false and the file
			// in the temp folder at RKFilePath.
			if (InternetCheckerService.State == InternetState.Online)
			{
				try
				{
					WebClient wc = new WebClient();
					wc.UploadFile(WellKnownAttributes.UploadAddress, rkfile);
					// IsOK is set before cleanup, so it stays true even if starting the lookup
					// below throws. After deletion, RKFilePath names a file that no longer exists.
					ret.IsOK = true;
					try
					{
						File.Delete(rkfile);
					}
					catch { }
					TariscopeLicenseController lc = new TariscopeLicenseController(hardwareIdentityService.GetHardwareId());
					lc.StartActivationLookup(RequestID);
				}
				catch { }
			}


			return ret;
		}
		private string GenerateRequestID()
		{
			// The D format gives 36 characters, 32 hex digits in hyphen-separated groups; the same
			// id names the request file.
			return string.Format("{0:D}", Guid.NewGuid());
		}
		private string CreateRKFile(ActivationRequest Request, string RequestID)
		{
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.AppendChild(xmlDoc.CreateElement("Registration"));
			XmlElement element = xmlDoc.DocumentElement;
			element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Version)).InnerText = "1.0";
			element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.ApplicationName)).InnerText = "Tariscope Core";
			// Version, a hyphen and the release date as yyyyMMdd. Relies on
			// VersionCheckerService's constructor, the only place CurrentVersion is set.
			element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.ApplicationVersion)).InnerText = $"{VersionCheckerService.CurrentVersion.Version}-{VersionCheckerService.CurrentVersion.ReleaseDate:yyyyMMdd}";

			// A known serial sends serial, Email and Comment; without one, owner, Address and
			// Contact go along with Email and Comment.
			if (!String.IsNullOrEmpty(Request.SerialKey))
			{
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Serial)).InnerText = Request.SerialKey;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Email)).InnerText = Request.Email;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Comment)).InnerText = Request.Comment;
			}
			else
			{
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Owner)).InnerText = Request.Owner;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Address)).InnerText = Request.Address;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Contact)).InnerText = Request.Contact;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Email)).InnerText = Request.Email;
				element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.Comment)).InnerText = Request.Comment;
			}			

			// ComputerID is added after the form fields, and the document is saved in the temp
			// folder as the request GUID plus .rk.
			string filename = Path.Combine(Path.GetTempPath(), RequestID + ".rk");
			element.AppendChild(xmlDoc.CreateElement(WellKnownAttributes.ComputerID)).InnerText = hardwareIdentityService.GetHardwareId();
			xmlDoc.Save(filename);

			return filename;
		}
		public async Task LoadExistingKey(byte[] keyContent)
		{
			// Runs on the thread pool. The cached info is not refreshed here and stays until
			// expiry or an UpdateCache call.
			await Task.Run(() => {
				TariscopeLicenseController controller = new TariscopeLicenseController(hardwareIdentityService.GetHardwareId());
				controller.UploadKey(keyContent);
				controller.Load();
			});
		}		
		
		private TariscopeInfo LoadInfoAsync()
		{
			TariscopeLicenseController lc = new TariscopeLicenseController(hardwareIdentityService.GetHardwareId());
			// When no key loads, the placeholder from TariscopeInfo.Default is returned and cached
			// like a real key.
			if (!lc.Load()) return TariscopeInfo.Default();
            
			string serial = lc.GetElement("serial");
			string keydesc = lc.Key.KeyDescription ?? string.Empty;
			string edition = lc.GetElement("edition");
			// The abonents element must hold an integer, or int.Parse throws and no info is
			// returned.
			int abonents = int.Parse(lc.GetElement("abonents"));
			string restrict = lc.GetElement("restrict");
			string restrictTypes = lc.GetElement("restricttypes");
			// Pipe-joined summary: edition Provider, abonents 500, restrict yes and types calls
			// give "Provider|500|calls". If restrict is not yes, the last part is "-".
			string features = $"{lc.GetElement("edition")}|{lc.GetElement("abonents")}|{(lc.GetElement("restrict") == "yes" ? lc.GetElement("restricttypes") : "-")}";
            string owner = lc.GetElement("owner");            
			// A missing ExpireDate becomes DateTime.MinValue, which the trial test below treats as
			// not trial.
			DateTime validTo = lc.ExpireDate ?? default;
            DateTime supportTo = lc.Key.GetSubscriptionTo();
			bool fraud;
			try
			{
				fraud = lc.GetElement("fraud") == "yes";
			}
			catch { fraud = false; }
			EnumVerifyResult vr = lc.Validate();
			bool provider = (lc.Key.Attributes[WellKnownAttributes.Edition] == "Provider");
			bool trial = false;
			// Dates outside the 1900 to 3000 range count as no real expiry. Inside it, trial means
			// expiring within 15 days, including dates already past: 10 days ahead is trial, 30
			// days ahead is not.
			if (validTo <= new DateTime(1900, 01, 01) || validTo >= new DateTime(3000, 1, 1))
			{
				trial = false;
			}
			else
			{
				if (validTo <= DateTime.Now.AddDays(15))
				{
					trial = true;
				}
			}

			return new TariscopeInfo
			{
                KeyDescription = keydesc,
                EditionKey = edition,
                AbonentsAmount = abonents,
				Features = features,
				RestrictKey = restrict,
				RestrictTypesKey = restrictTypes,
				Owner = owner,				
				SerialKey = serial,
				ValidTo = validTo,
				SupportTo = supportTo,
				FraudIncluded = fraud,
				IsValid = vr == EnumVerifyResult.OK,
				IsProvider = provider,
				IsTrial = trial,
			};
		}

		private async void ActivationLookuperOnActivated(object sender, ActivationEventArgs e)
		{
			await UpdateCache();
		}

	}
}
