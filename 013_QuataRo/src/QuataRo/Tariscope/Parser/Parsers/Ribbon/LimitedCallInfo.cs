/*
 * Holds the ID, direction, originator and terminator of one call row. ParentRecordSearch builds a
 * new instance from the latest viCalls row for a station that matches a number within the three
 * hours up to a given time. The instance it is called on is not changed.
 */
using System;
using System.Text;
using System.Data;
using Microsoft.Data.SqlClient;
using System.Data.SqlTypes;

namespace QuataRo.Tariscope.Parser.Parsers.Ribbon
{
    /// <summary>
    /// Ограниченная информация о звонке.
    /// </summary>
    public class LimitedCallInfo
    {
        public Int64 ID;
        public String Originator;
        public String Terminator;
        public Int32 CallDirection;

        /// <summary>
        /// These defaults are what ParentRecordSearch returns when no row matches, so an ID of 0
        /// means nothing was found.
        /// </summary>
        public LimitedCallInfo()
        {
            ID = 0;
            Originator = "";
            Terminator = "";
            CallDirection = 0;
        }

        /// <summary>
        /// Поиск первичного звонка.
        /// </summary>
        /// <param name="dn">Контекст поиска</param>
        /// <param name="conn">Строка подключения базы данных</param>
        /// <param name="sdate">Дата совершения звонка</param>
        /// <param name="pbxid">Идентификатор станции</param>
        public LimitedCallInfo ParentRecordSearch(string dn, string conn, DateTime sdate, int pbxid)
        {
            LimitedCallInfo m = new LimitedCallInfo();

            // Matches rows from 180 minutes before sdate up to sdate inclusive, where Originator
            // or CLID equals dn, on the given PBXID, and takes only the newest one.
            string sqlexpression = "SELECT TOP(1) ID, CallDirection, Originator, Terminator, CLID FROM viCalls " +
                "WHERE CallDateTime BETWEEN Dateadd(mi,-180,@sdate) " +
                "AND Dateadd(mi,0,@sdate) AND (Originator = @dn OR CLID = @dn) "
                + "AND PBXID = @pbxid " +
                "ORDER BY CallDateTime DESC";

            using (SqlConnection connection = new SqlConnection(conn))
            {
                connection.Open();
                SqlCommand command = MSSQL.NewQuery(connection, sqlexpression);
                command.Parameters.AddWithValue("@sdate", sdate);
                // A null dn is sent as an empty string, so it matches only rows whose Originator
                // or CLID is empty.
                command.Parameters.AddWithValue("@dn", dn ?? string.Empty);
                command.Parameters.AddWithValue("@pbxid", pbxid);
                using SqlDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                    m.ID = reader.GetInt64(0);
                    // Unboxing with a byte cast needs the column value to be a byte, or it throws
                    // InvalidCastException.
                    m.CallDirection = (byte)reader["CallDirection"];
                    m.Originator = reader.GetString(2);
                    m.Terminator = reader.GetString(3);
                    // The loop reads at most one row.
                    break;
                }
            }
            return m;
        }
    }
}
