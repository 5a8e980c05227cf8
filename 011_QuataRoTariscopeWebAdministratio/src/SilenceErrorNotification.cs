/*
 * Records, for one PBX ID and date, a predicted value, the real value, a maximum and a deviation.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class SilenceErrorNotification
    {
        public int PBXID { get; set; }
        public float Predicted { get; set; }
        public float Real { get; set; }
        public float Max { get; set; }
        public float Deviation { get; set; }
        public DateTime Date { get; set; }
    }
}
