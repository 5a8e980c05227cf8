/*
 * Serves the per-subscriber account API: a summary of debt, charges and payments for one day, the
 * charges in a date range, recording a payment, and listing payments. Each action first rejects a
 * non-positive id. It then calls IsAbonentExist, which opens its own connection to look the
 * subscriber up, and only after that does its own work through the DAL or model classes.
 * Exceptions thrown inside each action's try block become a 400 with an ApiErrorMessage. Both
 * Summary overloads share GetSummary, which copies the DAL summary into the API model.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using Newtonsoft.Json;

using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    /// <summary>
    /// The controller name fills [controller], so these actions sit under api/accounts, and the JWT
    /// and license attributes come from BaseApiController.
    /// </summary>
    [Route("api/[controller]")]
    public class AccountsController : BaseApiController
    {
        public AccountsController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        /// <summary>
        /// Answers GET api/accounts/summary under the same Api key as the typed overload, and hands
        /// the summary object to Ok without the type switch.
        /// </summary>
        [ServiceFilter(typeof(LicenseProviderOnly))]
        [HttpGet("summary")]
        [Api("accounts.summary")]
        public IActionResult Summary(int id, int year, int month, int day)
        {
            // An absent query parameter binds to 0 for an int, so a missing id is also rejected
            // here.
            if (id <= 0)
                return BadRequest(new ApiErrorMessage<string>("Unable to get the subscribers, you must provide an id."));

            if (!IsAbonentExist(id))
                return BadRequest(new ApiErrorMessage<string>($"Unable to get account summary of subscriber with id ({id}). Subscriber not found."));

            try
            {
                // Only a zero or negative part falls back to today's part. For example, year=0,
                // month=2, day=30 becomes the 30th of February of the current year, the DateTime
                // constructor throws, and the catch reports a date error; month=13 throws the same
                // way.
                DateTime dt = new DateTime(year <= 0 ? DateTime.Now.Year : year,
                month <= 0 ? DateTime.Now.Month : month,
                day <= 0 ? DateTime.Now.Day : day);

                return Ok(GetSummary(id, dt));
            }
            catch
            {
                // The catch also covers GetSummary, so a database failure there is reported as a
                // date error too.
                return BadRequest(new ApiErrorMessage<string>("Cannot determine date from arguments."));
            }
        }

        /// <summary>
        /// Answers GET api/accounts/summary/{type}, where type binds from the route. A value that
        /// matches no named case falls into the default branch and yields the object.
        /// </summary>
        [ServiceFilter(typeof(LicenseProviderOnly))]
        [HttpGet("summary/{type}")]
        [Api("accounts.summary")]
        public IActionResult Summary(int id, int year, int month, int day, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest(new ApiErrorMessage<string>("Unable to get the subscribers, you must provide an id."));

            if (!IsAbonentExist(id))
                return BadRequest(new ApiErrorMessage<string>($"Unable to get account summary of subscriber with id ({id}). Subscriber not found."));

            try
            {
                DateTime dt = new DateTime(year <= 0 ? DateTime.Now.Year : year,
                month <= 0 ? DateTime.Now.Month : month,
                day <= 0 ? DateTime.Now.Day : day);

                SubscriberAccountSummary summary = GetSummary(id, dt);

                switch (type)
                {
                    case OutputType.json:
                    default:
                        return Ok(summary);
                    case OutputType.xml:
                        // For xml the string produced by the ToXml extension is returned instead
                        // of the object.
                        return Ok(summary.ToXml());
                }
            }
            catch
            {
                return BadRequest(new ApiErrorMessage<string>("Cannot determine date from arguments."));
            }
        }

        /// <summary>
        /// Serves GET api/accounts/charges. Both dates must pass DateTime.TryParse, but the
        /// original strings, not parsed values, are what GetCharges receives.
        /// </summary>
        [ServiceFilter(typeof(LicenseProviderOnly))]
        [HttpGet("charges")]
        [Api("accounts.charges")]
        public IActionResult Charges(int id, string fromdate, string todate, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest(new ApiErrorMessage<string>("Unable to get the subscribers, you must provide the correct id."));

            if (!IsAbonentExist(id))
                return BadRequest(new ApiErrorMessage<string>($"Unable to get the date of subscriber with id ({id}). The subscriber not found."));

            DateTime date1;
            if (!DateTime.TryParse(fromdate, out date1))
                return BadRequest(new ApiErrorMessage<string>("Invalid format of the first date"));

            if (!DateTime.TryParse(todate, out date1))
                return BadRequest(new ApiErrorMessage<string>("Invalid format of the second date"));

            try
            {
                List<Charge> charges = new List<Charge>();
                var subscriberCharges = new SubscriberCharges();
                // GetCharges builds its list from the subscriber id and the two raw date strings,
                // and its result replaces the empty list created above.
                charges = subscriberCharges.GetCharges(id, fromdate, todate);
                // Serializing here means Ok receives a finished indented JSON string rather than
                // an object for the framework to format.
                string json = JsonConvert.SerializeObject(charges, Formatting.Indented);
                return Ok(json);
            }
            catch
            {
                return BadRequest(new ApiErrorMessage<string>("Cannot get information from the database"));
            }
        }

        /// <summary>
        /// Stores one payment and answers with its new id, the subscriber id and the payment date
        /// as indented JSON.
        /// </summary>
        [ServiceFilter(typeof(LicenseProviderOnly))]
        [HttpPost("payment")]
        [Api("accounts.payment")]
        public IActionResult Payment(int id, string paymentday, string payment, int paymenttype, string bank, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest(new ApiErrorMessage<string>("Unable to get the subscribers, you must provide the correct subsriberid."));

            if (!IsAbonentExist(id))
                return BadRequest(new ApiErrorMessage<string>($"Unable to get the date of subscriber with id ({id}). The subscriber not found."));

            DateTime date1;
            if (!DateTime.TryParse(paymentday, out date1))
                return BadRequest(new ApiErrorMessage<string>("Invalid format of the payment date"));

            // Commas become dots unless the first comma is the first character. So "12,50" turns
            // into "12.50", a string with no comma passes through because IndexOf gives -1 and
            // Replace finds nothing, and ",5" stays as it is.
            if (payment.IndexOf(",") != 0)
                payment = payment.Replace(",", ".");

            if (!decimal.TryParse(payment, out decimal sum))
                return BadRequest(new ApiErrorMessage<string>("Invalid format of the payment"));

            // Only payment types 0 through 3 get past this check.
            if (paymenttype < 0 || paymenttype > 3)
                return BadRequest(new ApiErrorMessage<string>("Invalid payment type"));

            SubscriberPayment sp = new SubscriberPayment();
            // The using declaration keeps this connection open until the method returns, covering
            // the insert and the serialization that follows.
            using var connection = TariscopeSettings.Connection.GetConnection();
            Accounts accounts = new Accounts(connection);
            try
            {
                // AddPayment gets an empty string in its fourth position and returns the id of the
                // stored payment, which is echoed back to the caller.
                int paymentId = accounts.AddPayment(id, date1, sum, string.Empty, bank, paymenttype);
                sp.paymentid = paymentId;
                sp.subscriberid = id;
                sp.paymentday = date1;

                string json = JsonConvert.SerializeObject(sp, Formatting.Indented);
                return Ok(json);
            }
            catch
            {
                return BadRequest(new ApiErrorMessage<string>("Cannot save the payment into the database"));
            }
        }

        [ServiceFilter(typeof(LicenseProviderOnly))]
        [HttpGet("payments")]
        [Api("accounts.payments")]
        public IActionResult Payments(int id, string fromdate, string todate, int paymentid, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest(new ApiErrorMessage<string>("Unable to get the subscribers, you must provide the correct subsriberid."));

            if (!IsAbonentExist(id))
                return BadRequest(new ApiErrorMessage<string>($"Unable to get the date of subscriber with id ({id}). The subscriber not found."));

            // A paymentid of 0, which is also the value when absent, skips these checks, so the
            // date strings reach GetPayments unvalidated. Any other value must be positive, and
            // both dates must parse.
            if (paymentid != 0)
            {
                if (paymentid < 0)
                    return BadRequest(new ApiErrorMessage<string>("Invalid id of the payment"));

                DateTime date1;
                if (!DateTime.TryParse(fromdate, out date1))
                    return BadRequest(new ApiErrorMessage<string>("Invalid format of the first date"));

                if (!DateTime.TryParse(todate, out date1))
                    return BadRequest(new ApiErrorMessage<string>("Invalid format of the second date"));
            }

            Payments pays = new Payments();
            List<Payments> payments = new List<Payments>();
            try
            {
                // GetPayments receives the raw date strings and the payment id, and the list is
                // sent as indented JSON the same way as in Charges.
                payments = pays.GetPayments(id, fromdate, todate, paymentid);
                string json = JsonConvert.SerializeObject(payments, Formatting.Indented);
                return Ok(json);
            }
            catch
            {
                return BadRequest(new ApiErrorMessage<string>("Cannot get the payments into the database"));
            }
        }

        #region Private Methods

        [NonAction]
        private bool IsAbonentExist(int ID)
        {
            // Opens and disposes a connection on every call, and treats a null result from Details
            // as a missing subscriber.
            using var connection = TariscopeSettings.Connection.GetConnection();
            return Abonents.Instance(connection).Details(ID) != null;
        }

        [NonAction]
        private SubscriberAccountSummary GetSummary(int ID, DateTime dt)
        {
            using var connection = TariscopeSettings.Connection.GetConnection();
            // Reads the DAL summary for the subscriber and day on its own connection. Debt becomes
            // start_debt and MonthCharge becomes charge in the API model.
            AbonentAccountSummary accountSummary = Accounts.Instance(connection).GetAccountSummary(ID, dt);
            // date uses the round-trip "o" format, an ISO 8601 string. Because dt is built from
            // date parts only, its time is midnight and its Kind is Unspecified, so no offset
            // suffix is printed.
            return new SubscriberAccountSummary
            {
                charge = accountSummary.MonthCharge,
                end_debt = accountSummary.EndDebt,
                start_debt = accountSummary.Debt,
                payment = accountSummary.Payment,
                date = dt.ToString("o")
            };
        }

        #endregion
    }
}
