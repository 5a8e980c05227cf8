/*
 * Holds one directory-number range as From and To text and loads every range configured for one
 * piece of equipment from the DNPlanes table.
 */
using System.Collections.Generic;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.Parser.Parsers.Ribbon
{
    public class DNrange
    {
        public string FromDN;
        public string ToDN;

        public DNrange()
        {
            this.FromDN = "";
            this.ToDN = "";
        }

        /// <summary>
        /// Returns one DNrange per DNPlanes row for pbxid in reader order, or an empty list when
        /// there are none. A NULL From or To value would fail the string cast.
        /// </summary>
        public List<DNrange> GetRangeList(int pbxid, string cstring)
        {
            DNrange range = new DNrange();
            List<DNrange> DNrange = new List<DNrange>();

            using (var conn = new SqlConnection(cstring))
            {
                conn.Open();

                using (var readDNplan = MSSQL.NewQuery(conn, "SELECT * FROM DNPlanes WHERE PBXID = " + pbxid.ToString(), 30).ExecuteReader())
                {
                    while (readDNplan.Read())
                    {
                        range.FromDN = (string)readDNplan["From"];
                        range.ToDN = (string)readDNplan["To"];
                        DNrange.Add(range);
                        // Each row gets its own object, so the list entries do not share fields.
                        range = new DNrange();
                    }
                }
            }
            return DNrange;
        }
    }
}
