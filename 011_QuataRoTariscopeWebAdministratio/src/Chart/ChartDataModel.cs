/*
 * Holds one chart's series and axis labels, and derives two totals from the views: the highest
 * single value and the sum of all values.
 */
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartDataModel
    {
        public string Period { get; set; }
        public string PeriodName { get; set; }
        public int MaskNum { get; set; }
        public string AdditionalData { get; set; }
        public Dictionary<int, string> Ticks { get; set; }
        public List<ChartViewModel> Views { get; set; }

        /// <summary>
        /// Starts from 0, so empty Views gives 0; an empty or null Data in any view throws. Views
        /// with values {1,5} and {3,2} give 5.
        /// </summary>
        public int Max
        {
            get
            {
                int max = 0;
                foreach (var i in Views)
                {
                    int localMax = i.Data.Max(x => x.Value);
                    if (localMax > max)
                    {
                        max = localMax;
                    }
                }
                return max;
            }
        }

        /// <summary>
        /// The same example gives 1+5+3+2 = 11.
        /// </summary>
        public int Calls
        {
            get
            {
                return Views.Sum(x => x.Data.Sum(y => y.Value));
            }
        }

        public ChartDataModel()
        {
            Ticks = new Dictionary<int, string>();
            Views = new List<ChartViewModel>();
        }
    }
}
