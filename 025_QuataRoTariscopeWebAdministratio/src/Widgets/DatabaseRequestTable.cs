/*
 * Runs a configured SQL query against the application database and turns the result into an HTML
 * table fragment for the dashboard. Update reads the query text from its
 * DatabaseRequestTableConfiguration, opens a connection from TariscopeSettings, loads every row
 * into a DataTable and hands it to ConvertDataTableToHTML, storing the markup in Response. If
 * anything inside the try block throws, Response holds the HTML-encoded exception message instead,
 * so a failure still leaves displayable text.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Data;
using System.Net;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class DatabaseRequestTable : WidgetBase
    {
        public string Response { get; set; }
        public DatabaseRequestTable() : this(-1) { }

        public DatabaseRequestTable(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.DatabaseRequestTableName;
            Title = Name;
            Description = Resources.Resource.DatabaseRequestTableDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            // The default query returns at most three rows of two columns and is used until a
            // saved configuration replaces it.
            Configuration = new DatabaseRequestTableConfiguration
            {
                Request = "SELECT top 3 FullName, DisconnectDate FROM Abonents"
            };
        }

        public override string GetUID()
        {
            return "{21DD7900-6D8D-49B2-9358-E1B5E6DA7785}";
        }

        public override void Update()
        {
            var Configuration = base.Configuration as DatabaseRequestTableConfiguration;
            try
            {
                using (var DataReader = new SqlConnection(TariscopeSettings.Connection.ConnectionString))
                {
                    DataReader.Open();
                    SqlCommand command = new SqlCommand(Configuration.Request, DataReader);
                    SqlDataReader reader = command.ExecuteReader();
                    DataTable table = new DataTable();
                    // Load consumes the whole reader, so the reader is closed only after the table
                    // is filled; the using block disposes the connection even when an exception
                    // escapes.
                    table.Load(reader);
                    Response = ConvertDataTableToHTML(table);
                    reader.Close();
                }
            }
            catch (Exception exc) 
            {
                Response = WebUtility.HtmlEncode(exc.Message);
            }
        }

        /// <summary>
        /// Builds only the thead and tbody parts, with no enclosing table tag, so the surrounding
        /// markup must supply it. Every column name and cell value is HTML-encoded, and a DBNull
        /// cell becomes an empty cell because its ToString is empty. For two columns and one row
        /// the result is one header row with two th cells, then a tbody holding one tr with two td
        /// cells.
        /// </summary>
        private string ConvertDataTableToHTML(DataTable dt)
        {
            string html = string.Empty;

            //add header row
            
            html += "<thead class=\"WidgetText\"><tr>";
            for (int i = 0; i < dt.Columns.Count; i++)
                html += "<th>" + WebUtility.HtmlEncode(dt.Columns[i].ColumnName) + "</th>";
            html += $"</tr></thead><tbody>";
            //add rows
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                html += "<tr>";
                for (int j = 0; j < dt.Columns.Count; j++)
                    html += "<td>" + WebUtility.HtmlEncode(dt.Rows[i][j].ToString()) + "</td>";
                html += "</tr>";
            }
            html += $"</tbody>";

            return html;
        }
    }
}
