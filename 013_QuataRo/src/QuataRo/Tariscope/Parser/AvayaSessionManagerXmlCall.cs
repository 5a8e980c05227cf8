/*
 * Builds one call from an XML record at construction and copies its values into read-only
 * properties. The call element is joined with its parties, sip_entities, ip_addresses, usage and
 * tenant_ids sections, and only the first combination is used. Duration comes from an ISO
 * 8601–style duration string. Direction uses the same length rules as the text record. IsXmlRow is
 * a cheap check on the bracket characters only.
 */
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.Common;
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace QuataRo.Tariscope.Parser
{
    public class AvayaSessionManagerXmlCall : IAvayaSessionManagerCall
    {
        string _xmlCall;
        bool _isOpenCallTag;

        public AvayaSessionManagerXmlCall(string strCall)
        {
            CreateCall(strCall);
        }

        public DateTime CallTime { get; private set; }

        public int Duration { get; private set; }

        public string ConditionCode { get; private set; }

        public string DialNumber { get; private set; }

        public string CallingNumber { get; private set; }

        public string TerminatingSIP { get; private set; }

        public string OriginatingSIP { get; private set; }

        public string FeatureFlag { get; private set; }

        public string BCC { get; private set; }

        public string MAUUI { get; private set; }

        public string ResourceFlag { get; private set; }

        public string Bandwidth { get; private set; }

        public string AvGSID { get; private set; }

        public string CallingPartyIP { get; private set; }

        public string CalledPartyIP { get; private set; }

        public string CallUsageVoice { get; private set; }

        public string CallUsageVideo { get; private set; }

        public string CallUsageFax { get; private set; }

        public string CallUsageText { get; private set; }

        public string CallUsageOther { get; private set; }

        public string Codec { get; private set; }

        public string CallingPartyTenantId { get; private set; }

        public string CalledPartyTenantId { get; private set; }

        public string CarriageReturn { get; private set; }

        public string LineFeed { get; private set; }

        public CallDirection GetCallDirection()
        {
            CallDirection callDir = CallDirection.Unknown;
            if (DialNumber.Length <= 5 && CallingNumber.Length <= 5)
            {
                callDir = CallDirection.Internal;
            }
            else if (CallingNumber.Length <= 5)
            {
                callDir = CallDirection.Outgoing;
            }
            else if (DialNumber.Length <= 5)
            {
                callDir = CallDirection.Incoming;
            }
            else if (DialNumber.Length >= 5 && CallingNumber.Length >= 5)
            {
                callDir = CallDirection.Transit;
            }

            return callDir;
        }

        /// <summary>
        /// Checks only that the trimmed row starts with '&lt;' and ends with '&gt;'. Whether the
        /// XML is well formed is not checked until XDocument.Parse runs in the constructor.
        /// </summary>
        public static bool IsXmlRow(string row)
        {
            if (row.IsNullOrEmpty()) return false;
            if (row.IsNullOrWhitespace()) return false;

            string r = row.Trim();
            return (r[0] == '<' && r[r.Length - 1] == '>');
        }

        private void CreateCall(string strCall)
        {
            // Each "from" is a cross join, so a call missing any of these sections produces no
            // item, and an element with several matches produces several combinations.
            var items = from item in XDocument.Parse(strCall).Descendants("call")
                        from parties in item.Descendants("parties")
                        from sipEntities in item.Descendants("sip_entities")
                        from ipAddresses in item.Descendants("ip_addresses")
                        from usage in item.Descendants("usage")
                        from tenantIds in item.Descendants("tenant_ids")
                        select new
                        {
                            item = item,
                            parties = parties,
                            sipEntities = sipEntities,
                            ipAddresses = ipAddresses,
                            usage = usage,
                            tenantIds = tenantIds
                        };

            // The query runs only when FirstOrDefault is reached, and only the first combination
            // is built. A missing child element makes its .Value access throw a
            // NullReferenceException.
            var result = (from item in items
                         select new 
                         {
                             // The zzz offset is part of the text, and the parse returns the time
                             // converted to local time.
                             CallTime = DateTime.ParseExact(item.item.Element("call_time").Value,
                              "yyyy-MM-ddTHH:mm:sszzz", CultureInfo.InvariantCulture),
                             Duration = ParseDuration(item.item.Element("duration").Value),
                             ConditionCode = item.item.Element("condition_code").Value,
                             DialNumber = item.parties.Element("dialed_number").Value,
                             CallingNumber = item.parties.Element("calling_number").Value,
                             TerminatingSIP = item.sipEntities.Element("terminating").Value,
                             OriginatingSIP = item.sipEntities.Element("originating").Value,
                             FeatureFlag = item.item.Element("feature_flag").Value,
                             BCC = item.item.Element("bcc").Value,
                             MAUUI = item.item.Element("ma_uui").Value,
                             ResourceFlag = item.item.Element("resource_flag").Value,
                             Bandwidth = item.item.Element("bandwidth").Value,
                             AvGSID = item.item.Element("av_gsid").Value,
                             CallingPartyIP = item.ipAddresses.Element("calling").Value,
                             CalledPartyIP = item.ipAddresses.Element("called").Value,
                             CallUsageVoice = item.usage.Element("voice").Value,
                             CallUsageVideo = item.usage.Element("video").Value,
                             CallUsageFax = item.usage.Element("fax").Value,
                             CallUsageText = item.usage.Element("text").Value,
                             CallUsageOther = item.usage.Element("other").Value,
                             Codec = item.item.Element("codec").Value,
                             CallingPartyTenantId = item.tenantIds.Element("calling").Value,
                             CalledPartyTenantId = item.tenantIds.Element("called").Value
                         }).FirstOrDefault();


            // If no combination matched, result is null and this line throws, so the constructor
            // fails on incomplete records.
            CallTime = result.CallTime;
            Duration = result.Duration;
            ConditionCode = result.ConditionCode;
            DialNumber = result.DialNumber;
            CallingNumber = result.CallingNumber;
            TerminatingSIP = result.TerminatingSIP;
            OriginatingSIP = result.OriginatingSIP;
            FeatureFlag = result.FeatureFlag;
            BCC = result.BCC;
            MAUUI = result.MAUUI;
            ResourceFlag = result.ResourceFlag;
            Bandwidth = result.Bandwidth;
            AvGSID = result.AvGSID;
            CallingPartyIP = result.CallingPartyIP;
            CalledPartyIP = result.CalledPartyIP;
            CallUsageVoice = result.CallUsageVoice;
            CallUsageVideo = result.CallUsageVideo;
            CallUsageFax = result.CallUsageFax;
            CallUsageText = result.CallUsageText;
            CallUsageOther = result.CallUsageOther;
            Codec = result.Codec;
            CallingPartyTenantId = result.CallingPartyTenantId;
            CalledPartyTenantId = result.CalledPartyTenantId;
        }

        /// <summary>
        /// Walks the string, skipping 'P' and 'T' and collecting digits. 'H' sets hours and 'M'
        /// sets minutes. For example, "PT1H2M3.5S" gives 1 h 2 min 3 s, which is 3723. An 'M'
        /// before 'T' is still read as minutes, because 'T' is only skipped.
        /// </summary>
        private static int ParseDuration(string str)
        {
            int hour = 0, min = 0, sec = 0;
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < str.Length; i++)
            {
                if (str[i] != 'P' && str[i] != 'T')
                {
                    if (str[i] == 'H')
                    {
                        hour = Convert.ToInt32(sb.ToString());
                        sb.Length = 0;
                        continue;
                    }
                    if (str[i] == 'M')
                    {
                        min = Convert.ToInt32(sb.ToString());
                        sb.Length = 0;
                        continue;
                    }
                    // Seconds are set when a dot or S follows them; any fraction is dropped.
                    if (str[i] == '.' || str[i] == 'S')
                    {
                        sec = Convert.ToInt32(sb.ToString());
                        break;
                    }
                    sb.Append(str[i]);
                }
            }
            // TimeSpan carries overflow, so 90 minutes counts as 5400 seconds.
            TimeSpan durationTimeSpan = new TimeSpan(hour,min, sec);
            return Convert.ToInt32(durationTimeSpan.TotalSeconds);
        }
    }
}
