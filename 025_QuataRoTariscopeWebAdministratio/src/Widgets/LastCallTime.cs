/*
 * Reports how long ago the date returned by a configured query lies, for a dashboard widget.
 * Update asks LastCallTimeConfiguration for its SQL text, runs it on a connection from
 * TariscopeSettings, reads the first column of the first row as a date, and sets HasTime and Time
 * for the view.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class LastCallTime : WidgetBase
    {
        public bool HasTime { get; set; }
        public TimeSpan Time { get; set; }
        public LastCallTime() : this(-1) { }

        public LastCallTime(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.LastCallTimeName;
            Title = Name;
            Description = Resources.Resource.LastCallTimeDesc;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new LastCallTimeConfiguration
            {
            };
        }

        public override string GetUID()
        {
            return "{F983AC05-1658-40D5-ADD8-B5BAB3DAB01E}";
        }

        public override void Update()
        {
            var Configuration = base.Configuration as LastCallTimeConfiguration;
            string upSql = Configuration.ToSQL();
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand cmd = MSSQL.NewQuery(cn, upSql))
                {
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        // Only the first row is read. An empty result sets HasTime to false and
                        // leaves Time at its previous value, so the view has to check HasTime
                        // before using Time.
                        if (rdr.HasRows && rdr.Read())
                        {
                            HasTime = true;
                            // The span is measured against local DateTime.Now: a stored date 90
                            // seconds in the past gives 00:01:30, and a date in the future gives a
                            // negative span.
                            Time = DateTime.Now - rdr.GetDateTime(0);
                        }
                        else
                        {
                            HasTime = false;
                        }
                    }
                }
            }
        }
    }
}
