/*
 * Shows how many subscribers are counted against the number the license allows, as a caption, a
 * percentage and a colour class for a progress bar. Update waits for license info from the
 * LicenseService passed in through SetupLicenseService, so that method must run before Update. The
 * count comes from the Abonents data layer, which uses the provider variant when the license info
 * marks a provider installation.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Threading.Tasks;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class LisenceUsage : WidgetBase
    {
        public string LicenseUsedTitle { get; set; }
        public string ProgresColor { get; set; }
        public string ProgresMessage { get; set; }
        public int Percent { get; set; }
        public LisenceUsage() : this(-1) { }
        public LisenceUsage(int ID)
        {
            this.ID = ID;
            Version = "0.0.2";
            Author = "QuataRo";
            Name = Resources.Resource.LicenseUsageName;
            Title = Name;
            Description = Resources.Resource.LisenceUsageDescription;
            IsStatic = false;
            IsRemovable = true;
            IsService = false;
            HasConfiguration = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{4173666F-6847-448B-90D7-90368FA22730}";
        }

        public override void Update()
        {
            // Wait blocks the calling thread until the license service answers.
            Task<TariscopeInfo> tInfoTask = this.License.GetInfoAsync();
            tInfoTask.Wait();
            int abonentCount;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                abonentCount = tInfoTask.Result.IsProvider ? Abonents.Instance(cn).CalculateAmountPro() : Abonents.Instance(cn).CalculateAmount();
            }

            LicenseUsedTitle = String.Format(Resource.X1FromX2, abonentCount, tInfoTask.Result.AbonentsAmount);
            // Integer arithmetic truncates the result: 37 subscribers out of 50 gives 3700 / 50 =
            // 74.
            this.Percent = abonentCount * 100 / tInfoTask.Result.AbonentsAmount;

            // Below 50 percent maps to success, 50 to 79 to warning, and 80 and above to danger; a
            // value of 74 therefore shows warning.
            if (Percent < 50)
            {
                ProgresColor = "success";
            }
            else if (Percent < 80)
            {
                ProgresColor = "warning";
            }
            else
            {
                ProgresColor = "danger";
            }

            // The colour is chosen from the uncapped value, so 60 of 50 gives 120 percent and
            // danger. Percent is then capped at 100 so the bar stays within its track.
            if(abonentCount > tInfoTask.Result.AbonentsAmount)
            {
                Percent = 100;
            }
        }

        public override void SetupLicenseService(LicenseService License)
        {
            this.License = License;
        }
    }
}
