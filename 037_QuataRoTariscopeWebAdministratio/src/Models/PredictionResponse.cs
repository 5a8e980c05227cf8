/*
 * Result holder pairing a count with a text body; without arguments they start as zero and an
 * empty string, otherwise both are given.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Models
{
    internal class PredictionResponse
    {
        public int Count { get; set; }
        public string Body { get; set; }

        public PredictionResponse()
        {
            Count = 0;
            Body = string.Empty;
        }
        public PredictionResponse(int Count, string Body)
        {
            this.Count = Count;
            this.Body = Body;
        }
    }
}
