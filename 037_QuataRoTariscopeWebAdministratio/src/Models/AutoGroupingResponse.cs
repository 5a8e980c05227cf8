/*
 * Result holder for an abnormals count and a maximum deviation, both starting at zero.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Models
{
    class AutoGroupingResponse
    {
        public int AbnormalsCount { get; set; }
        public float MaxDeviation { get; set; }

        public AutoGroupingResponse()
        {
            AbnormalsCount = 0;
            MaxDeviation = 0;
        }
    }
}
