/*
 * Shows figures from the AIAbnormalAbonents table, but only while a particular service is running.
 * Update checks the service through ServiceInstallerAPI first, then runs one aggregate query and
 * copies its single row into the public properties that the widget view reads. When the service is
 * stopped, the query is skipped and the properties keep whatever values they held before.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Components;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class AbnormalAbonents : WidgetBase
    {
        /// <summary>
        /// An aggregate without GROUP BY returns exactly one row even when the table is empty. On
        /// an empty table, isnull turns the null minimum, maximum and date into 0, so the typed
        /// getters in Update never read DBNull.
        /// </summary>
        const string DATA_SQL = @"select count(id) as  AbnormalAbonentsCount,
	                              isnull(min(deviation), 0) as MinDeviation,
	                              isnull(max(deviation), 0) as MaxDeviation,
	                              isnull(max(RecDate), 0) as ReportDate
                                  from AIAbnormalAbonents";
        public bool IsRuning { get; set; }
        public string ReportDate { get; set; }
        public decimal MinDeviation { get; set; }
        public decimal MaxDeviation { get; set; }
        public Int32 AbnormalAbonentsCount { get; set; }
        public string CountColor { get; set; }

        public AbnormalAbonents() : this(-1) { }

        public AbnormalAbonents(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.AbnormalAbonentsName;
            Title = Name;
            Description = Resource.AbnormalAbonentsDesc;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{F5301888-E515-447A-87C8-331009C6BEA0}";
        }

        public override void Update()
        {
            IsRuning = ServiceInstallerAPI.IsServiceRunning("TariscopePredictions");

            if (IsRuning)
            {
                using (var query = MSSQL.NewQuery(TariscopeSettings.Connection.GetConnection(), DATA_SQL))
                {
                    using (var reader = query.ExecuteReader())
                    {
                        // The query yields a single row, so this loop assigns each property once.
                        while (reader.Read())
                        {
                            AbnormalAbonentsCount = reader.GetInt32(0);
                            MinDeviation = reader.GetDecimal(1);
                            MaxDeviation = reader.GetDecimal(2);
                            ReportDate = reader.GetDateTime(3).ToShortDateString();
                        }

                        // CountColor takes the first color whenever any row was counted, and the
                        // second color when the count is 0.
                        if (AbnormalAbonentsCount > 0)
                            CountColor = "#E74856";
                        else
                            CountColor = "#00B294";
                    }
                }
            }
        }
    }
}
