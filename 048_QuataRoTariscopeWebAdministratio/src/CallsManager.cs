/*
 * Looks up single values by ID in the Tariscope database, sets the category of calls, and exports
 * tracer records as a four-column table. Every database method opens its own connection, runs one
 * query built with String.Format, and on any exception logs it and falls back to null, an empty
 * string or 0. Callers therefore cannot tell a missing row from a failure. The export side reads
 * rows from ToExport and builds styles lazily through Style, and ToExport must be set before
 * RowsCount or GetCellText is used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CallsManager : IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Updates one call's CategoryID; the early return inside the using blocks still disposes
        /// the command and connection. A null category throws inside the try and is only logged.
        /// </summary>
        public void SetCallCategory(long CallId, QuataRo.Tariscope.DAL.Category category)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"update Calls set CategoryID = {0} where ID = {1}", category.ID, CallId)))
                    {
                        cmd.ExecuteNonQuery();
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Sets the same category on many calls with one UPDATE. The IDs are joined into an IN
        /// list, so [5, 7] becomes in (5,7). An empty list gives in (), which the server rejects,
        /// and that error is only logged.
        /// </summary>
        public void SetCallCategory(List<long> CallIds, QuataRo.Tariscope.DAL.Category category)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"update Calls set CategoryID = {0} where ID in ({1})", category.ID, String.Join(",", CallIds))))
                    {
                        cmd.ExecuteNonQuery();
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Works like the overload above but takes the category ID directly, so no Category object
        /// is needed.
        /// </summary>
        public void SetCallCategory(List<long> CallIds, int CategoryId)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"update Calls set CategoryID = {0} where ID in ({1})", CategoryId, String.Join(",", CallIds))))
                    {
                        cmd.ExecuteNonQuery();
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }
        /// <summary>
        /// Aliases CallSeconds as DurationSeconds for LiteCallModel and builds the model from the
        /// first row. It returns null when no row matches or the query fails.
        /// </summary>
        public LiteCallModel GetLiteCall(long CallId)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select NumberA, NumberB, CallSeconds as DurationSeconds from viCalls where Id = {0}", CallId)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return new LiteCallModel(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return null;
        }
        /// <summary>
        /// Reads fifteen columns of one call from viCalls into SimpleCallModel. A null result means
        /// there was no row or an error was logged.
        /// </summary>
        public SimpleCallModel GetSimpleCall(long CallId)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select ID, CallDateTime, NumberA, NumberB, CallSeconds, RecType, CallType, Cost, Cost2, CallDirection, FromAbonent, ToAbonent, ToTelephone, CallingParty, CalledParty from viCalls where Id = {0}", CallId)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return new SimpleCallModel(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return null;
        }

        /// <summary>
        /// Matches the ID against both the incoming and the outgoing provider columns and returns
        /// the first name found. ToString turns a NULL name into an empty string, which is also the
        /// result when no row matches or an error is logged.
        /// </summary>
        public string GetProviderName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 Name from CallProvider Where IncomingProviderID={0} or OutgoingProviderID={1}",ID,ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader[0].ToString();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Reads the abonent's NodeID. It returns 0 both when there is no row and on any error,
        /// including a NULL value that GetInt32 cannot read.
        /// </summary>
        public int GetNoteIDOfAbonent(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 NodeID from Abonents where ID={0}",ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetInt32(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return 0;
        }
        
        /// <summary>
        /// Reads the plan name from Planes. A NULL name makes GetString throw, which ends in the
        /// catch and returns an empty string.
        /// </summary>
        public string GetRatePlanName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 Name from Planes where ID={0}", ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Reads the PBX name, with the same empty-string fallback for no row or an error.
        /// </summary>
        public string GetPBXName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 Name from PBXs where ID={0}",ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// The full name comes from ab_mc_abonents, not from Abonents, which is the table
        /// GetNoteIDOfAbonent reads.
        /// </summary>
        public string GetAbonentName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 FullName from ab_mc_abonents where ID={0}",ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Reads the category name and falls back to an empty string when no row matches or an
        /// error occurs.
        /// </summary>
        public string GetCategoryName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 Name from Categories where ID={0}", ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Calls the scalar function TelephoneCodesGetname with the current thread culture name,
        /// such as en-US. The same ID can therefore return different text depending on the culture
        /// of the calling thread.
        /// </summary>
        public string GetDestinationName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select dbo.TelephoneCodesGetname({0}, @culture)", ID)))
                    {
                        cmd.Parameters.AddWithValue("@culture", System.Globalization.CultureInfo.CurrentCulture.Name);
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Reads the tariff name from Tarifs and returns an empty string when no row matches or an
        /// error occurs.
        /// </summary>
        public string GetPhoneRateName(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 Name from Tarifs where Id={0}",ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetString(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Reads the provider ID of a tariff, where 0 means no row or a logged failure. The ID can
        /// be passed to GetProviderName to get a provider name.
        /// </summary>
        public int GetPhoneRateProviderID(int ID)
        {
            try
            {
                using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    using (var cmd = MSSQL.NewQuery(conn, String.Format(@"select top 1 ProviderID from Tarifs where Id={0}", ID)))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetInt32(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return 0;
        }
        
        public Export.ExportTo Format { get; set; }
        /// <summary>
        /// These are the rows of the export; set them before asking for RowsCount or cell text.
        /// </summary>
        public List<TracerRecord> ToExport { get; set; }

        /// <summary>
        /// These are the header texts by column index. ColumnsCount returns 4 to match, and
        /// GetColumnName indexes this array directly, so any column above 3 throws.
        /// </summary>
        public string[] ColumnHeaders = new string[] {
            "Time",
            "Event type",
            "Result",
            "Data"
        };

        public int ColumnsCount
        {
            get
            {
                return 4;
            }
        }


        public int RowsCount
        {
            get
            {
                return ToExport.Count;
            }
        }

        /// <summary>
        /// Only the time column is typed as DateTime, and every other column is typed as text.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)

            {
                case 0:
                    return typeof(System.DateTime);
                default:
                    return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            return 180;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }
        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Time is written in the round-trip "o" format, and Step and Result use their own
        /// ToString. A null record or null Data shows "no data" in the data column, and any column
        /// beyond 3 gives an empty string.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return ToExport[row].Time.ToString("o") ?? "";
                case 1:
                    return ToExport[row].Step.ToString() ?? "";
                case 2:
                    return ToExport[row].Result.ToString() ?? "";
                case 3:
                    return ToExport[row]?.Data?.ToString() ?? "no data";
                default:
                    return "";
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 is the header row and gets the head style; all other rows get the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
                return Style.Value.GetHeadStyle();
            return Style.Value.GetRegularStyle();
        }


        /// <summary>
        /// The style wrapper is created by its default constructor on first access and is then
        /// shared by the table, header and cell styles.
        /// </summary>
        public Lazy<Export.ExportStyleWraper> Style { get; set; } = new Lazy<Export.ExportStyleWraper>();
    }
}
