/*
 * One named chart series mapping a point index to a count.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartViewModel
    {
        public string Name { get; set; }
        public int Number { get; set; }
        public Dictionary<int, int>? Data { get; set; }

        /// <summary>
        /// Pre-fills keys 0..fill-1 with 0, so fill 60 gives 60 zero points; fill 0 leaves Data
        /// empty.
        /// </summary>
        public ChartViewModel(int fill = 60)
        {
            this.Name = "Empty";
            this.Number = 1;
            this.Data = new Dictionary<int, int>();
            for (int i = 0; i < fill; i++)
            {
                Data[i] = 0;
            }
        }
    }
}
