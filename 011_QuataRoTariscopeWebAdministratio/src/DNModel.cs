/*
 * Wraps a data-layer DN with its own id and the id of its range.
 */
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DNModel
    {
        public int Id { get; set; }

        public DN DN { get; set; }

        public int RangeId { get; set; }
    }
}
