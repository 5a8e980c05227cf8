/*
 * Data access for the dashboard. A Widgets instance wraps the one SqlConnection passed to Instance
 * and runs stored procedures and ad-hoc queries on it. It covers a user's installed widgets, their
 * layouts and JSON settings, the allowed-widget list, server details, and call and account
 * figures. Save and Add hand off to each other depending on the sign of the widget id.
 * LoadConfiguration deserializes into any class that has a parameterless constructor, such as the
 * configuration types.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

using Microsoft.Data.SqlClient;

using Newtonsoft.Json;

using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.DAL
{
    public class Widgets
    {
        private SqlConnection cn;

        /// <summary>
        /// The constructor is private, so Instance is the only way to create a Widgets object, and
        /// each call to it returns a new wrapper over the given connection.
        /// </summary>
        private Widgets(SqlConnection cn)
        {
            this.cn = cn;
        }

        public static Widgets Instance(SqlConnection cn)
        {
            return new Widgets(cn);
        }

        /// <summary>
        /// Runs ab_mc_widgetslist for the owner and turns each row into an InstalledWidgetModel,
        /// keeping reader order; if there are no rows the list is empty.
        /// </summary>
        public List<InstalledWidgetModel> Load(string Owner)
        {
            var lb = new List<InstalledWidgetModel>();
            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetslist", true);
            cmd.Parameters["@owner"].Value = Owner;
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                {
                    lb.Add(new InstalledWidgetModel(dr));
                }
            }

            return lb;
        }

        /// <summary>
        /// Sets the Title of one WidgetInstalled row; a null name is stored as an empty string, and
        /// the result is true only when a row matched the ID.
        /// </summary>
        public bool Rename(int ID, string NewName)
        {
            SqlCommand cmd = MSSQL.NewQuery(cn,
               string.Format("UPDATE WidgetInstalled SET Title=@title WHERE ID={0}", ID), 30);
            cmd.Parameters.AddWithValue("@title", NewName ?? string.Empty);
            return cmd.ExecuteNonQuery() > 0;
        }

        /// <summary>
        /// Returns the UID from the first row that reads as a string; a row that throws on
        /// GetString, such as one holding NULL, is skipped, and if no row is usable the result is
        /// an empty string.
        /// </summary>
        public string GetUID(int ID)
        {
            using (SqlDataReader dr = MSSQL.NewQuery(this.cn, string.Format("SELECT UID FROM WidgetInstalled WHERE ID={0}", ID), 30).ExecuteReader())
            {
                while (dr.Read())
                {
                    try
                    {
                        return dr.GetString(0);
                    }
                    catch
                    {
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Updates an existing widget's title, drag flag and four layout rectangles (xs, sm, md,
        /// lg) through ab_mc_widgetsave. The sign of the id picks the path: 0 returns false, a
        /// negative id means a new widget and goes to Add, and a positive id is saved here.
        /// </summary>
        public bool Save(DimensionDataModel widget, string Owner)
        {
            if (widget.id == 0)
            {
                return false;
            }

            if (widget.id < 0)
            {
                return this.Add(widget, Owner);
            }

            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetsave", true);
            SqlParameterCollection Params = cmd.Parameters;

            Params["@id"].Value = widget.id;
            Params["@title"].Value = widget.title != null ? widget.title : "";
            Params["@draggable"].Value = widget.draggable != false ? 1 : 0;

            Params["@xsLeft"].Value = widget.xs.Left;
            Params["@xsTop"].Value = widget.xs.Top;
            Params["@xsWidgt"].Value = widget.xs.Width;
            Params["@xsHeight"].Value = widget.xs.Height;

            Params["@smLeft"].Value = widget.sm.Left;
            Params["@smTop"].Value = widget.sm.Top;
            Params["@smWidgt"].Value = widget.sm.Width;
            Params["@smHeight"].Value = widget.sm.Height;

            Params["@mdLeft"].Value = widget.md.Left;
            Params["@mdTop"].Value = widget.md.Top;
            Params["@mdWidgt"].Value = widget.md.Width;
            Params["@mdHeight"].Value = widget.md.Height;

            Params["@lgLeft"].Value = widget.lg.Left;
            Params["@lgTop"].Value = widget.lg.Top;
            Params["@lgWidgt"].Value = widget.lg.Width;
            Params["@lgHeight"].Value = widget.lg.Height;

            cmd.ExecuteNonQuery();

            // Success is read back from the command's first parameter after execution and must
            // convert to an integer above zero.
            return Convert.ToInt32(cmd.Parameters[0].Value) > 0;
        }

        /// <summary>
        /// Inserts a new widget for the owner through ab_mc_widgetadd, together with its UID, flags
        /// and four layout rectangles. Only a negative id reaches the insert: 0 returns false and a
        /// positive id is sent to Save, so for example id -3 inserts while id 7 updates.
        /// </summary>
        public bool Add(DimensionDataModel widget, string Owner)
        {
            if (widget.id == 0)
            {
                return false;
            }

            if (widget.id > 0)
            {
                return this.Save(widget, Owner);
            }

            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetadd", true);
            SqlParameterCollection Params = cmd.Parameters;

            Params["@id"].Value = widget.id;
            Params["@owner"].Value = Owner;
            Params["@title"].Value = widget.title != null ? widget.title : "";
            Params["@uid"].Value = widget.uid;
            Params["@draggable"].Value = widget.draggable != false ? 1 : 0;
            Params["@removable"].Value = widget.removable != false ? 1 : 0;

            Params["@xsLeft"].Value = widget.xs.Left;
            Params["@xsTop"].Value = widget.xs.Top;
            Params["@xsWidgt"].Value = widget.xs.Width;
            Params["@xsHeight"].Value = widget.xs.Height;

            Params["@smLeft"].Value = widget.sm.Left;
            Params["@smTop"].Value = widget.sm.Top;
            Params["@smWidgt"].Value = widget.sm.Width;
            Params["@smHeight"].Value = widget.sm.Height;

            Params["@mdLeft"].Value = widget.md.Left;
            Params["@mdTop"].Value = widget.md.Top;
            Params["@mdWidgt"].Value = widget.md.Width;
            Params["@mdHeight"].Value = widget.md.Height;

            Params["@lgLeft"].Value = widget.lg.Left;
            Params["@lgTop"].Value = widget.lg.Top;
            Params["@lgWidgt"].Value = widget.lg.Width;
            Params["@lgHeight"].Value = widget.lg.Height;

            cmd.ExecuteNonQuery();

            return Convert.ToInt32(cmd.Parameters[0].Value) > 0;
        }

        /// <summary>
        /// Reads a widget's JSON settings through ab_mc_widgetloadconfig and deserializes them into
        /// T. If there are no rows, the newly constructed T with its defaults is returned; if there
        /// are several rows, the text of the last one is used.
        /// </summary>
        public T LoadConfiguration<T>(int ID) where T : class, new()
        {
            var result = new T();

            string json = "";

            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetloadconfig", true);
            cmd.Parameters["@widgetID"].Value = ID;

            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                if (dr.HasRows)
                {
                    while (dr.Read())
                    {
                        json = dr.GetValue(0).ToString();
                    }

                    // Dates in the JSON are parsed with the current culture's short date pattern
                    // and short time pattern joined by a space, for example M/d/yyyy h:mm tt under
                    // en-US.
                    Newtonsoft.Json.JsonSerializerSettings settings = new JsonSerializerSettings()
                    {
                        DateFormatString = DateTimeFormatInfo.CurrentInfo.ShortDatePattern + " " + DateTimeFormatInfo.CurrentInfo.ShortTimePattern
                    };

                    result = JsonConvert.DeserializeObject<T>(json, settings);
                }
            }

            return result;
        }

        /// <summary>
        /// Stores the given JSON text for a widget as is; returns true when the procedure reports
        /// at least one affected row.
        /// </summary>
        public bool SaveConfiguration(int ID, string Json)
        {
            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetsaveconfig", true);
            cmd.Parameters["@widgetID"].Value = ID;
            cmd.Parameters["@json"].Value = Json;

            return cmd.ExecuteNonQuery() > 0;
        }

        /// <summary>
        /// Removes a widget through ab_mc_widgetdelete; an ID of zero or below returns false
        /// without touching the database.
        /// </summary>
        public bool Delete(int ID)
        {
            if (ID <= 0)
            {
                return false;
            }

            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_widgetdelete", true);
            cmd.Parameters["@id"].Value = ID;

            return cmd.ExecuteNonQuery() > 0;
        }

        /// <summary>
        /// Adds a UID to WidgetAllowed, storing null as an empty string; any exception is logged
        /// and reported as false instead of being thrown.
        /// </summary>
        public bool AllowWidget(string UID)
        {
            try
            {
                SqlCommand cmd = MSSQL.NewQuery(cn,
               "insert into WidgetAllowed values(@uid)", 30);
                cmd.Parameters.AddWithValue("@uid", UID ?? string.Empty);
                return cmd.ExecuteNonQuery() > 0;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);

                return false;
            }
        }
        /// <summary>
        /// Deletes every WidgetAllowed row with this UID; returns false when no row matched or when
        /// an exception was logged.
        /// </summary>
        public bool ForbidWidget(string UID)
        {
            try
            {
                SqlCommand cmd = MSSQL.NewQuery(cn,
               "delete from  WidgetAllowed where UID=@uid", 30);
                cmd.Parameters.AddWithValue("@uid", UID ?? string.Empty);
                return cmd.ExecuteNonQuery() > 0;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);

                return false;
            }
        }
        /// <summary>
        /// Collects every UID in WidgetAllowed; if reading fails part way, the error is logged and
        /// the UIDs read so far are returned.
        /// </summary>
        public List<string> LoadAllowedUIDs()
        {
            List<string> Result = new List<string>();

            try
            {
                using (var reader = MSSQL.NewQuery(cn, "select UID from WidgetAllowed", 30).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        Result.Add(reader.GetString(0));
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return Result;
        }

        /// <summary>
        /// Builds a DatabaseInfoModel from ab_mc_getdatabaseinformation; if there are several rows
        /// the last one is kept, and if there are none the result is null.
        /// </summary>
        public DatabaseInfoModel GetDatabaseInformation()
        {
            DatabaseInfoModel rt = null;

            using (SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_getdatabaseinformation", true))
            {
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        rt = new DatabaseInfoModel(reader);
                    }
                }
            }

            return rt;
        }

        public bool IsExpressEdition()
        {
            using (SqlDataReader dr = MSSQL.NewQuery(this.cn, "select charindex('Express Edition',@@version)", 30).ExecuteReader())
            {
                if (!dr.HasRows)
                {
                    return false;
                }

                while (dr.Read())
                {
                    if (Convert.ToInt32(dr.GetValue(0)) > 0)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// SQL is a composite format string in which From fills {0} and To fills {1}, both inserted
        /// as plain text. The first column of the first row is returned as an int; a value that is
        /// not an Int32, such as NULL, or the absence of any row gives 0.
        /// </summary>
        public int GetCallsCount(string SQL, string From, string To)
        {
            using (SqlDataReader dr = MSSQL.NewQuery(this.cn, string.Format(SQL, From, To), 30).ExecuteReader())
            {
                while (dr.Read())
                {
                    try
                    {
                        return dr.HasRows ? dr.GetInt32(0) : 0;
                    }
                    catch
                    {
                        return 0;
                    }
                }
            }

            return 0;
        }

        /// <summary>
        /// Runs the given SQL and returns the first column of the first row as a string; if there
        /// is no row, or the value is NULL or not a string, the result is the text NaN.
        /// </summary>
        public string GetChartLabel(string SQL)
        {
            using (SqlDataReader dr = MSSQL.NewQuery(this.cn, SQL, 30).ExecuteReader())
            {
                while (dr.Read())
                {
                    try
                    {
                        return dr.HasRows ? dr.GetString(0) : "NaN";
                    }
                    catch
                    {
                        return "NaN";
                    }
                }
            }

            return "NaN";
        }

        /// <summary>
        /// Calls ab_accounts_getdebtforall with the given date and returns the first row's first
        /// column as a decimal, or 0 when no row comes back; errors while reading that value are
        /// not caught here.
        /// </summary>
        public decimal GetBalanceToDate(DateTime dt)
        {
            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_accounts_getdebtforall", true);
            cmd.Parameters["@todate"].Value = dt;

            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                {
                    return dr.GetDecimal(0);
                }
            }

            return 0;
        }

        /// <summary>
        /// Calls ab_accounts_getpaymentforall for the from-to range and returns the first row's
        /// decimal; a missing row or a failed read, such as a NULL value, gives 0.
        /// </summary>
        public decimal GetPaymentsInPeriod(DateTime from, DateTime to)
        {
            SqlCommand cmd = MSSQL.NewCommand(cn, "ab_accounts_getpaymentforall", true);
            SqlParameterCollection Params = cmd.Parameters;
            Params["@fromdate"].Value = from;
            Params["@todate"].Value = to;

            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                {
                    try
                    {
                        return dr.GetDecimal(0);
                    }
                    catch
                    {
                        return 0;
                    }
                }
            }

            return 0;
        }
    }
}
