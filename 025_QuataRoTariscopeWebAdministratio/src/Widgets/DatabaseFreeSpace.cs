/*
 * Reports how much of a fixed size limit the database uses, but only on an Express edition server.
 * Update asks the DAL for the edition. When it is Express, Update parses the database size and
 * derives a clamped percentage, a title string and a progress color name.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Globalization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class DatabaseFreeSpace : WidgetBase
    {
        public bool IsExpress { get; set; }
        public int Percent { get; set; }
        public string ProgresColor { get; set; }
        public string LicenseUsedTitle { get; set; }

        public DatabaseFreeSpace() : this(-1) { }

        public DatabaseFreeSpace(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.DatabaseFreeSpaceName;
            Title = Name;
            Description = Resource.DatabaseFreeSpaceDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{A99D5B07-6EB7-43FB-9166-327B200D49AF}";
        }

        public override void Update()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var dal = DAL.Widgets.Instance(connection);

                IsExpress = dal.IsExpressEdition();

                if (IsExpress)
                {
                    // A comma decimal separator is replaced by a dot before the invariant parse,
                    // so "1,5" and "1.5" both give 1.5.
                    decimal value = decimal.Parse(dal.GetDatabaseInformation().DBSize.Replace(',', '.'), CultureInfo.InvariantCulture);

                    // This is a truncated percentage of 10240; a size of 5120 gives 50.
                    Percent = (int)((value * 100) / 10240);

                    // Below 1024, the title shows the size as read against 10*1024. At 1024 and
                    // above it divides by 1024, so 2048 prints "2.00" against 10.
                    LicenseUsedTitle = value < 1024 ?
                        string.Format(Resource.X1MBFromX2MB, value.ToString("F2"), 10*1024) :
                        string.Format(Resource.X1GBFromX2GB, (value / 1024).ToString("F2"), 10);

                    if (Percent > 100)
                        Percent = 100;

                    // Percent is clamped to 100 first. Under 50 gives "success", 50 to 79 gives
                    // "warning", and 80 and up gives "danger", so 5120 shows "warning".
                    if (Percent < 50)
                        ProgresColor = "success";
                    else if (Percent < 80)
                        ProgresColor = "warning";
                    else
                        ProgresColor = "danger";
                }
            }

        }
    }
}
