/*
 * Expands placeholder codes in a path or file name template and replaces characters that are not
 * allowed in paths or file names with "_". Date codes use the current local time; the second
 * overload also reads one row from ab_mc_abonents and substitutes its columns and a few short
 * codes. Lookup errors are logged and the template is still returned with the remaining codes
 * expanded.
 */
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Shared.Components;
using System;
using System.Data;
using System.IO;
using System.Linq;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Helpers
{
    static class PathHelper
    {
        /// <summary>
        /// Replaces date codes, sanitises, then replaces "%ab", so characters in AbonentIDs are
        /// kept as given and are not turned into "_".
        /// </summary>
        internal static string ProcessTemplate(string PathPart, bool IsFileName, string AbonentIDs = "")
        {
            var date = DateTime.Now;
            // String.Replace is ordinal and case-sensitive, so "%m" is the month and "%M" the
            // minute; "%y" gives all four year digits, e.g. 2024, not two.
            PathPart = PathPart
                .Replace("%d", date.Day.ToString("00"))
                .Replace("%m", date.Month.ToString("00"))
                .Replace("%y", date.Year.ToString("00"))
                .Replace("%h", date.Hour.ToString("00"))
                .Replace("%M", date.Minute.ToString("00"))
                .Replace("%s", date.Second.ToString("00"));
            // File names use the stricter set, which also covers path separators; a path template
            // keeps its separators.
            var invalidChars = IsFileName ? Path.GetInvalidFileNameChars() : Path.GetInvalidPathChars();
            foreach (var c in invalidChars)
            {
                PathPart = PathPart.Replace(c, '_');
            }

            if (!String.IsNullOrWhiteSpace(AbonentIDs))
            {
                PathPart = PathPart.Replace("%ab", AbonentIDs);
            }

            return PathPart;
        }

        /// <summary>
        /// Order here is "%ab", then the abonent's columns, then "%a", "%e" and "%n", then date
        /// codes, and sanitising last, so values read from the database are also cleaned.
        /// </summary>
        internal static string ProcessTemplate(string PathPart, bool IsFileName, int AbonentId, string ConnectionString, string AbonentIDs = null)
        {
            var date = DateTime.Now;

            if (!String.IsNullOrWhiteSpace(AbonentIDs))
            {
                PathPart = PathPart.Replace("%ab", AbonentIDs);
            }

            // An id of zero or less skips the lookup and leaves abonent codes in the text.
            if (AbonentId > 0)
            {
                try
                {
                    using (var conn = MSSQL.GetNewConnection(ConnectionString))
                    using (var cmd = MSSQL.NewQuery(conn, "select * from ab_mc_abonents where id=@id"))
                    {
                        cmd.Parameters.AddWithValue("@id", AbonentId);
                        using (var rs = cmd.ExecuteReader())
                        {
                            // With no matching row, the column and short codes stay as literal
                            // text.
                            if (rs.HasRows && rs.Read())
                            {
                                // Each column becomes "%" plus its lowercase name and runs before
                                // the short and date codes, so a code like "%a" or "%d" cannot
                                // break a longer column name that starts with the same letter.
                                foreach (var name in Enumerable.Range(0, rs.FieldCount).Select(x => rs.GetName(x).ToLower()))
                                {
                                    PathPart = PathPart.Replace($"%{name}", rs.GetValue(name).ToString());
                                }

                                PathPart = PathPart
                                    .Replace("%a", AbonentId.ToString())
                                    .Replace("%e", rs.GetString("firstdn"))
                                    .Replace("%n", rs.GetString("fullname"));
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    // Any failure, such as a bad connection string or a missing column, is logged
                    // and swallowed; date codes are still applied below.
                    Logger.Exception(e);
                }
            }

            PathPart = PathPart
                .Replace("%d", date.Day.ToString("00"))
                .Replace("%m", date.Month.ToString("00"))
                .Replace("%y", date.Year.ToString("00"))
                .Replace("%h", date.Hour.ToString("00"))
                .Replace("%M", date.Minute.ToString("00"))
                .Replace("%s", date.Second.ToString("00"));

            var invalidChars = IsFileName ? Path.GetInvalidFileNameChars() : Path.GetInvalidPathChars();
            foreach (var c in invalidChars)
            {
                PathPart = PathPart.Replace(c, '_');
            }

            return PathPart;
        }
    }
}
