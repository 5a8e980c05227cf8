/*
 * One page of call log rows, with flags for whether more rows exist and whether export is allowed.
 */
using System.Collections.Generic;
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class CallLogModel
    {
        public List<CallLogRowModel> CallLogRows { get; set; }

        public bool HasMoreRows { get; set; }

		public bool IsExportAllowed { get; set; }

        public CallLogModel()
        {

            CallLogRows = new List<CallLogRowModel>();

        }
    }
}
