/*
 * Pairs a Tariscope call record ID with the whole talk and ring seconds to write.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Models
{
    public class LinkedCalls
    {
        public long ID { get; set; }
        public int Duration { get; set; }
        public int Ring { get; set; }
    }
}
