using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// Entry with warning messages of invalid user object field values.
    /// Occurs after an attempt to change a list of records.
    /// </summary>
    public class WarningModel
    {
        public List<object> invalidPasswords { get; set; }

        public string highAlert { get; set; }

        

        /// <summary>
        /// Starts empty so an entry without password warnings still enumerates.
        /// </summary>
        public WarningModel()
        {
            invalidPasswords=new List<object>();

        }
    }
}
