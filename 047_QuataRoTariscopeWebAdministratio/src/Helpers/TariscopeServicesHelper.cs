/*
 * Converts observer status messages, which use Protobuf Timestamp fields, into ObserverServerItem
 * view objects, for one item or for a whole list.
 */
using Google.Protobuf.WellKnownTypes;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Server;
using Microsoft.AspNetCore.Html;
using Microsoft.AspNetCore.Mvc.Rendering;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class TariscopeServicesHelper
    {
        public static List<ObserverServerItem> ToObserverServerItem(this List<ObserverItem> data)
        {
            List<ObserverServerItem> result = new List<ObserverServerItem>();
            foreach (ObserverItem item in data)
            {
                result.Add(item.ToObserverServerItem());
            }

            return result;
        }

        public static ObserverServerItem ToObserverServerItem(this ObserverItem data)
        {
            var a = new ObserverServerItem()
            {
                IsDatabaseConnected = data.IsDatabaseConnected,
                IsDatasourceConnected = data.IsDataSourceConnected,
            };

            // The Duration between now and LastPing counts as online when its Seconds field is
            // below 30. For example, a ping 10 seconds ago gives online. A missing ping falls back
            // to DateTime.MinValue, which gives offline.
            a.IsOnline = (Google.Protobuf.WellKnownTypes.Timestamp.FromDateTime(DateTime.UtcNow) - (data.LastPing ?? Google.Protobuf.WellKnownTypes.Timestamp.FromDateTime(DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc)))).Seconds < 30;
            // LastCall and LastCdr are converted to local time, Start stays UTC, and a missing
            // value becomes DateTime.MinValue.
            a.LastCall = (data.LastCall?.ToDateTime().ToLocalTime()) ?? DateTime.MinValue;
            a.LastCDR = (data.LastCdr?.ToDateTime().ToLocalTime()) ?? DateTime.MinValue;
            a.Start = data.Start?.ToDateTime() ?? DateTime.MinValue;
            // Drops the first nine characters, so "Observer.Main" becomes "Main". A shorter name
            // makes Substring throw.
            a.ProfileName = data.InstanceName.Substring("Observer.".Length);
            return a;
        }
    }
}
