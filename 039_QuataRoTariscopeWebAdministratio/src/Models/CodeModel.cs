/*
 * Describes a telephone code with names, a validity window and numeric ordering, so sorting
 * compares parsed numbers rather than text.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class CodeModel : IComparable<CodeModel>
    {
        public Dictionary<string, string> Names { get; set; } = new Dictionary<string, string>();

        public string Code { get; set; } = string.Empty;

        public long CodeLong
        {
            get
            {
                // TryParse leaves 0 for empty, non-numeric or overflowing text, so "12a" and ""
                // both read as 0.
                long.TryParse(Code, out long code);

                return code;
            }
        }

        public DateTime From { get; set; } = new DateTime(1900, 1, 1);

        public DateTime To { get; set; } = new DateTime(3000, 1, 1);

        /// <summary>
        /// Because the comparison is numeric, "0495" equals "495", and "20" sorts before "100".
        /// </summary>
        public int CompareTo(CodeModel other)
        {
            if (CodeLong < other.CodeLong)
            {
                return -1;
            }
            else
            {
                if (CodeLong > other.CodeLong)
                {
                    return 1;
                }
                else
                {
                    return 0;
                }
            }
        }
    }
}
