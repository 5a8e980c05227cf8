/*
 * Holds the personal-area configuration: company name and public URL, rate-plan update rules,
 * allowed categories, payment provider credentials, per-section visibility flags, authentication
 * settings and a rate-plan scheme. The Encrypt and Decrypt overrides pass the same seven
 * credential properties through the helpers of ConfigurationBase<PersonalAreaSettings>, so a round
 * trip restores each one. RatePlanSchemeJSON exposes RatePlanScheme as a JSON string that
 * Newtonsoft skips when serializing. CalculateDefaultRoute turns the Enable flags into the route
 * of the first enabled page.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Settings.Enums;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Settings.Models
{
    public class PersonalAreaSettings : ConfigurationBase<PersonalAreaSettings>
    {
        public string CompanyName { get; set; }
        public string TariscopePublicUrl { get; set; }
        
        public bool EditPersonalData { get; set; }
        
        public bool UpdateRatePlan { get; set; }
        public int UpdateRateServiceID { get; set; }
        public RateUpdate RateUpdateActivation { get; set; }
        public RateUpdateInterval RateUpdateInterval { get; set; }

        public bool IsAllowToUpdateCategories { get; set; }
        public bool IsAllowedFraudulentCategory { get; set; }
        /// <summary>
        /// The constructor sets this to an empty list, so a new instance starts with it non-null.
        /// </summary>
        public List<int> AllowedCategories { get; set; }

        public PaymentType MainPaymentMethod { get; set; }
        
        /// <summary>
        /// Both LiqPay keys are converted by Encrypt and Decrypt; LiqPayCurrency stays as plain
        /// text.
        /// </summary>
        public string LiqPayPrivateKey { get; set; }
        public string LiqPayPublicKey { get; set; }
        public string LiqPayCurrency { get; set; }

        /// <summary>
        /// Only PayPalClientId and PayPalClientSecret go through Encrypt and Decrypt; the sandbox
        /// flag, currency and fee flag are never converted.
        /// </summary>
        public bool PayPalIsSandbox { get; set; }
        public string PayPalClientId { get; set; }
        public string PayPalClientSecret { get; set; }
        public string PayPalCurrency { get; set; }
        public bool PayPalIsPayerPayFee { get; set; }

        /// <summary>
        /// Each flag shows one section; CalculateDefaultRoute checks them in the same order as they
        /// are declared here.
        /// </summary>
        public bool EnableProfile { get; set; }
        public bool EnableAccount { get; set; }
        public bool EnableDocuments { get; set; }
        public bool EnableCalls { get; set; }
        public bool EnableGroupCalls { get; set; }
        public bool EnableIPTraffic { get; set; }
        public bool EnablePayments { get; set; }
        public bool EnablePhonebook { get; set; }
        public bool EnableIssues { get; set; }
        public bool EnableInternalPhones { get; set; }
        public bool EnableExternalDirections { get; set; }

        /// <summary>
        /// ADDomain, ADAdmin and ADPassword below are all converted by Encrypt and Decrypt.
        /// </summary>
        public AuthType Authentication { get; set; }
        public string ADDomain { get; set; }
        public string ADAdmin { get; set; }
        public string ADPassword { get; set; }

        /// <summary>
        /// The constructor creates this empty, and the RatePlanSchemeJSON setter replaces it as a
        /// whole rather than merging into it.
        /// </summary>
        public Dictionary<int, List<int>> RatePlanScheme { get; set; }

        /// <summary>
        /// Ignored by Newtonsoft so the scheme is written out only once, through RatePlanScheme
        /// itself.
        /// </summary>
        [JsonIgnore]
        public string RatePlanSchemeJSON
        {
            get
            {
                // A scheme holding key 1 mapped to 2 and 3 serializes as {"1":[2,3]}; a null
                // RatePlanScheme yields the text "null".
                return JsonConvert.SerializeObject(RatePlanScheme);
            }
            set
            {
                // Any exception, for example from a null argument or malformed JSON, is caught
                // below, so this setter never throws.
                try
                {
                    // The JSON text "null" parses without error and sets RatePlanScheme to null
                    // rather than to an empty dictionary.
                    RatePlanScheme = JsonConvert.DeserializeObject<Dictionary<int, List<int>>>(value);
                }
                catch
                {
                    RatePlanScheme = new Dictionary<int, List<int>>() { };
                }
            }
        }

        public string DefaultRoute { get; set; }

        /// <summary>
        /// Only the two collections are created here; every string property stays null until it is
        /// assigned.
        /// </summary>
        public PersonalAreaSettings()
        {
            AllowedCategories = new List<int>();
            RatePlanScheme = new Dictionary<int, List<int>>();
        }

        /// <summary>Calculate default page for redirection</summary>
        public void CalculateDefaultRoute()
        {
            // The first enabled flag wins. With EnableProfile and EnableAccount false but
            // EnableDocuments true, DefaultRoute becomes PersonalArea/PersonalData/Documents. With
            // every flag false it falls through to PersonalArea/Empty.
            if (EnableProfile)
                DefaultRoute = "PersonalArea/PersonalData/Profile";
            else if (EnableAccount)
                DefaultRoute = "PersonalArea/PersonalData/Account";
            else if (EnableDocuments)
                DefaultRoute = "PersonalArea/PersonalData/Documents";
            else if (EnableCalls)
                DefaultRoute = "PersonalArea/Statistic/MyCalls";
            else if (EnableGroupCalls)
                DefaultRoute = "PersonalArea/Statistic/GroupCalls";
            else if (EnableIPTraffic)
                DefaultRoute = "PersonalArea/Statistic/IPTraffic";
            else if (EnablePayments)
                DefaultRoute = "PersonalArea/Payment";
            else if (EnablePhonebook)
                DefaultRoute = "PersonalArea/Service/PhoneBook";
            else if (EnableIssues)
                DefaultRoute = "PersonalArea/Service/Issues";
            else if (EnableInternalPhones)
                DefaultRoute = "PersonalArea/Service/Phones";
            else if (EnableExternalDirections)
                DefaultRoute = "PersonalArea/Service/Destinations";
            else
                DefaultRoute = "PersonalArea/Empty";
        }

        /// <summary>
        /// Each value is passed to the base helper together with its property name, so the name
        /// must match the one Decrypt passes for the same field.
        /// </summary>
        public override void Encrypt()
        {
            LiqPayPrivateKey = Encrypt(LiqPayPrivateKey, nameof(LiqPayPrivateKey));
            LiqPayPublicKey = Encrypt(LiqPayPublicKey, nameof(LiqPayPublicKey));

            ADDomain = Encrypt(ADDomain, nameof(ADDomain));
            ADAdmin = Encrypt(ADAdmin, nameof(ADAdmin));
            ADPassword = Encrypt(ADPassword, nameof(ADPassword));

            PayPalClientId = Encrypt(PayPalClientId, nameof(PayPalClientId));
            PayPalClientSecret = Encrypt(PayPalClientSecret, nameof(PayPalClientSecret));
        }

        /// <summary>
        /// Mirrors Encrypt over the same seven properties and names. A field added to only one of
        /// the two methods would not come back to its original value after a round trip.
        /// </summary>
        public override void Decrypt()
        {
            LiqPayPrivateKey = Decrypt(LiqPayPrivateKey, nameof(LiqPayPrivateKey));
            LiqPayPublicKey = Decrypt(LiqPayPublicKey, nameof(LiqPayPublicKey));

            ADDomain = Decrypt(ADDomain, nameof(ADDomain));
            ADAdmin = Decrypt(ADAdmin, nameof(ADAdmin));
            ADPassword = Decrypt(ADPassword, nameof(ADPassword));

            PayPalClientId = Decrypt(PayPalClientId, nameof(PayPalClientId));
            PayPalClientSecret = Decrypt(PayPalClientSecret, nameof(PayPalClientSecret));
        }
    }
}
