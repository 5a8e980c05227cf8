/*
 * Turns enum values and numeric codes into display text taken from the Resource strings.
 * GetEnumFields builds a code-to-text map for any enum by joining a key prefix with each member
 * name. The other methods map fixed view, grouping, call and payment codes to their resource
 * strings. No state is shared, and each call reads Resource afresh.
 */
using System;
using System.Collections.Generic;

using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class LocalizationHelper
    {
        /// <summary>
        /// Maps each member's integer value to localized text looked up under the prefix plus the
        /// member name. For example, prefix "Call" and member Mobile = 6 look up "CallMobile" and
        /// store that text under key 6. Underlying values must be distinct, because Add throws on a
        /// repeated key.
        /// </summary>
        public static Dictionary<int, string> GetEnumFields<T>(string prefix)
        {
            Dictionary<int, string> result = new Dictionary<int, string>();
            foreach (T item in Enum.GetValues(typeof(T)))
            {
                string s = Resource.ResourceManager.GetString(prefix + item.ToString());
                // A missing resource gives null, so the member name itself becomes the text.
                s = s ?? item.ToString();
                // Convert.ToInt32 takes the enum's numeric value; a member whose value lies
                // outside the int range throws OverflowException here.
                int intval = Convert.ToInt32(item);
                result.Add(intval, s);
            }
            return result;
        }
        /// <summary>
        /// View types not listed here return an empty string rather than throwing.
        /// </summary>
        public static string GetViewType(ViewTypeModel type)
        {
            switch (type)
            {
                case ViewTypeModel.Calls:
                    return Resource.ViewCallsType;
                case ViewTypeModel.Services:
                    return Resource.ViewServicesType;
                case ViewTypeModel.IPTraffic:
                    return Resource.ViewIPTrafficType;
                case ViewTypeModel.ProviderDetalization:
                    return Resource.ProviderDetalization;
            }
            return "";
        }
        /// <summary>
        /// Builds the key "ViewGroupingType" plus the given type. ResourceManager.GetString returns
        /// null when no such key exists, so callers may receive null.
        /// </summary>
        public static string GetGroupingType(string type) => Resource.ResourceManager.GetString("ViewGroupingType" + type);

        /// <summary>
        /// With NotOverride true, -1 maps to the NV text. Otherwise -1 and any code outside 0 to 16
        /// give an empty string: ToCallTypeString(-1) is empty, but ToCallTypeString(-1, true) is
        /// not.
        /// </summary>
        public static string ToCallTypeString(int type, bool NotOverride = false)
        {
            if (NotOverride && type == -1) return Resource.CallType_NV;
            switch (type)
            {
                case 0:
                    return Resource.CallType_Unknown;
                case 1:
                    return Resource.CallType_Internal;
                case 2:
                    return Resource.CallType_Incoming;
                case 3:
                    return Resource.CallType_Local;
                case 4:
                    return Resource.CallType_National;
                case 5:
                    return Resource.CallType_International;
                case 6:
                    return Resource.CallType_Mobile;
                case 7:
                    return Resource.CallType_Transit;
                case 8:
                    return Resource.CallType_CallStart;
                case 9:
                    return Resource.CallType_DTTraffic;
                case 10:
                    return Resource.CallType_DTDuration;
                case 11:
                    return Resource.CallType_VoIP;
                case 12:
                    return Resource.CallType_Corporate;
                case 13:
                    return Resource.CallType_SMS;
                case 14:
                    return Resource.CallType_MMS;
                case 15:
                    return Resource.CallType_FreeLine;
                case 16:
                    return Resource.CallType_PaidLine;
                case -1:
                default:
                    return String.Empty;
            }
        }
        /// <summary>
        /// Codes other than 1 to 5, including 0 and negatives, fall back to the Unknown payment
        /// text.
        /// </summary>
        public static string GetPaymentLocalization(int type)
        {
            switch (type)
            {
                case 0:
                default:
                    return Resource.PaymentType_Unknown;
                case 1:
                    return Resource.PaymentType_Cash;
                case 2:
                    return Resource.PaymentType_Receipt;
                case 3:
                    return Resource.PaymentType_BA;
                case 4:
                    return Resource.PaymentType_PC;
                case 5:
                    return Resource.PaymentType_Web;
            }
        }
    }
}
