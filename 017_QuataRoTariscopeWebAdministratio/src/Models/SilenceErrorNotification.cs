/*
 * A plain settable record that groups a PBX id with predicted, real and maximum values, their
 * deviation, and a date.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models
{
    public class SilenceErrorNotification
    {
        public Int32 PBXID { get; set; }

        public float Predicted { get; set; }

        public float Real { get; set; }

        public float Max { get; set; }

        public float Deviation { get; set; }

        public DateTime Date { get; set; }
    }
}
