/*
 * Exposes one static PersonalAreaSettings object filled with default values. Object-initializer
 * values are applied after the constructor runs, so AllowedCategories becomes a list holding 1
 * instead of the constructor's empty list, while RatePlanScheme keeps the constructor's empty
 * dictionary.
 */
using QuataRo.Tariscope.WebAdministration.Settings.Enums;
using QuataRo.Tariscope.WebAdministration.Settings.Models;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Settings
{
    public static class PASettings
    {
        /// <summary>
        /// A public, mutable static field: assigning a new instance, or changing its properties, is
        /// seen by every reader. The DefaultRoute given here equals what CalculateDefaultRoute
        /// would produce, because EnableProfile is true.
        /// </summary>
        public static PersonalAreaSettings Instance = new PersonalAreaSettings()
        {
            CompanyName = "Tariscope",
            TariscopePublicUrl = "http://localhost:8085",

            EditPersonalData = false,
            UpdateRatePlan = false,
            UpdateRateServiceID = -1,
            RateUpdateActivation = RateUpdate.NextMonth,
            RateUpdateInterval = RateUpdateInterval.Month,

            IsAllowToUpdateCategories = false,
            IsAllowedFraudulentCategory = false,
            AllowedCategories = new List<int>() { 1 },

            MainPaymentMethod = PaymentType.LiqPay,
            LiqPayPrivateKey = "private key",
            LiqPayPublicKey = "public key",
            LiqPayCurrency = "UAH",

            PayPalIsSandbox = false,
            PayPalClientId = "client id",
            PayPalClientSecret = "client secret",
            PayPalCurrency = "USD",
            PayPalIsPayerPayFee = true,

            EnablePayments = false,
            EnableAccount = true,
            EnableCalls = true,
            EnableDocuments = true,
            EnableExternalDirections = true,
            EnableGroupCalls = true,
            EnableInternalPhones = true,
            EnableIPTraffic = true,
            EnableIssues = false,
            EnablePhonebook = true,
            EnableProfile = true,

            Authentication = AuthType.Tariscope,
            ADDomain = "127.0.0.1",
            ADAdmin = "admin@domain.com",
            ADPassword = string.Empty,

            DefaultRoute = "PersonalArea/PersonalData/Profile"
        };
    }
}
