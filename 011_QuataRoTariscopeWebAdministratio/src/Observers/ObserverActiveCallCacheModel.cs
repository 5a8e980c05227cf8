/*
 * Cache entry pairing an active call's connection data with the time it was added.
 */
using System;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Models.Observers
{
    public class ObserverActiveCallCacheModel
    {
        public DateTime AddedTime { get; set; }
        public TelephonyConnection Content { get; set; }
    }
}
