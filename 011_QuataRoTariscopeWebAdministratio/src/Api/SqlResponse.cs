/*
 * Pairs a list of message strings with a list of two-dimensional string tables. The parameterless
 * constructor starts both lists empty, not null.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SqlResponse
    {
        public List<string> messages { get; set; }
        public List<string[,]> tables { get; set; }

        public SqlResponse()
            : this(new List<string>(), new List<string[,]>())
        { }

        public SqlResponse(List<string> messages, List<string[,]> tables)
        {
            this.messages = messages;
            this.tables = tables;
        }
    }

}
