/*
 * Shows the database details returned by the DAL, without changing them. Update opens a
 * connection, asks DAL.Widgets for the database information and stores the returned model in
 * DBInfo, which the view reads. The connection is disposed as soon as the call returns.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class DatabaseInformation : WidgetBase
    {
        /// <summary>
        /// DBInfo is null until the first Update, and each Update replaces it with a new model.
        /// </summary>
        public DatabaseInfoModel DBInfo { get; set; }
        public DatabaseInformation() : this(-1) { }

        public DatabaseInformation(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.DatabaseInformationName;
            Title = Name;
            Description = Resource.DatabaseInformationDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{40B2DA1C-4FA6-4F71-9AE5-EECF64C68647}";
        }

        public override void Update()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var dal = DAL.Widgets.Instance(connection);
                DBInfo = dal.GetDatabaseInformation();
            }
        }
    }
}
