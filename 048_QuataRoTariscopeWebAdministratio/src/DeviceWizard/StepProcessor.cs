/*
 * Saves the answers from each wizard page, with one method per step and that step's model as
 * input. Step_0 writes global settings and the main currency, and can add scheduled jobs. Step_2
 * creates or reuses a device record and returns its ID. Later steps take that ID as DeviceID and
 * update the same device: its type and optional flow collection, its routes' provider, a default
 * number range, and the auto-create flag. Every step opens its own connection, and no transaction
 * spans more than one step.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Models.DeviceWizard;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.DeviceWizard
{
    public class StepProcessor
    {
        public void Step_0(Step0Model data)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Properties.SetProperty(con, "VAT", data.VATPrecent.ToString(), "VAT value");
                Properties.SetProperty(con, "COUNTRYCODE", data.CountryCode, "Default Country code");
                Properties.SetProperty(con, "COMPANYNAME", data.CompanyName, "Default company name");
                Properties.SetProperty(con, "AUTOASSIGNEDACCOUNTID", data.AutoGenerateAccountID.ToString(), "AccountId is assigned automatically?");
                CurrencyNames.Instance(con).SetMainCurrency(data.MainCurrency);
                // Each enabled option follows the same pattern. Add creates a job named from a
                // resource string and returns its ID, Details reloads the job, its fields are
                // filled in, and Save writes it back.
                if (data.EnableTariscopeJobs)
                {
                    var jobsmgr = Jobs.Instance(con);
                    if (data.UpdateCurrencyProfile)
                    {
                        var id = jobsmgr.Add(Resource.CurrencyRatesUpdate);
                        var job = jobsmgr.Details(id);
                        job.Action = ActionTypeEnum.UpdateCurrency;
                        job.ProfileName = data.CurrencyProfile;
                        job.Period = JobPeriodEnum.EveryMonth;
                        job.IsActive = true;
                        jobsmgr.Save(job);
                    }
                    if (data.CreateDBBackups)
                    {
                        var id = jobsmgr.Add(Resource.BackupDatabase);
                        var job = jobsmgr.Details(id);
                        job.Action = ActionTypeEnum.FullBackup;
                        // BackupPeriod is cast directly to JobPeriodEnum, so it must equal the
                        // numeric value of one of that enum's members.
                        job.Period = (JobPeriodEnum)data.BackupPeriod;
                        job.IsActive = true;
                        job.FilePath = data.BackupPath;
                        // The %-tokens are stored unchanged in the file name and are not expanded
                        // here.
                        job.Filename = "backup-%y-%m-%d-%h-%M-%s.bak";
                        jobsmgr.Save(job);
                    }
                    if (data.EveryMonthOptyDB)
                    {
                        var id = jobsmgr.Add(Resource.Maintenance);
                        var job = jobsmgr.Details(id);
                        job.Action = ActionTypeEnum.Report;
                        job.Period = JobPeriodEnum.EveryMonth;
                        job.PeriodEvery = 3;
                        job.IsActive = true;
                        job.ReportName = "$service\\tsdboptimize.abr";
                        jobsmgr.Save(job);
                    }
                    if (data.EveryMonthClearDB)
                    {
                        var id = jobsmgr.Add(Resource.ArchiveOldData);
                        var job = jobsmgr.Details(id);
                        job.Action = ActionTypeEnum.BackupCalls;
                        job.Period = JobPeriodEnum.EveryMonth;
                        job.IsActive = true;
                        job.FilterName = Resource.CustomFilter;
                        // A SQL Server expression that selects calls dated more than one year
                        // before the current date.
                        job.FilterText = "CallDateTime<DATEADD(year,-1,GETDATE())";
                        job.FilePath = "%MyDocuments%\\Tariscope\\Archive";
                        job.Filename = "oldcalls%y-%m-%d.tsax";
                        jobsmgr.Save(job);
                    }
                }
            }
        }
        public int Step_2(Step2Model data)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var pbxmgr = PBXs.Instance(con);
                // Reuses a device on this node that has type "Auto" and the empty-device resource
                // name. A new record is created only when no such device exists.
                PBX pbx = pbxmgr.Load(data.NodeID).FirstOrDefault(x => x.PBXType == "Auto" && x.Name == Resource.EmptyPBXName);
                if (pbx == null)
                {
                    // The new device is first saved with only its node and name to obtain an ID.
                    // It is then reloaded, given its dialing codes, and saved a second time.
                    var id=pbxmgr.Save(new PBX()
                    {
                        NodeID = data.NodeID,
                        Name = data.DeviceName
                    });
                    var obj = pbxmgr.Details(id);
                    // 0 is returned when the freshly saved device cannot be reloaded.
                    if (obj == null) return 0;
                    obj.CountryCode = data.CountryCodes;
                    // Null regional, long-distance and international codes are stored as empty
                    // strings. CountryCodes is stored as given.
                    obj.RegionalCode = data.RegionCodes ?? "";
                    obj.LongDistanceCode = data.LongDistanceCode ?? "";
                    obj.InternationalCode = data.InternationalCode ?? "";
                    pbxmgr.Save(obj);
                    return id;
                }
                pbx.Name = data.DeviceName;
                pbx.CountryCode = data.CountryCodes;
                pbx.RegionalCode = data.RegionCodes ?? "";
                pbx.LongDistanceCode = data.LongDistanceCode ?? "";
                pbx.InternationalCode = data.InternationalCode ?? "";
                pbxmgr.Save(pbx);
                return pbx.ID;
            }
        }

        public void Step_3(Step3Model data)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var pbxmgr = PBXs.Instance(con);
                var pbx = pbxmgr.Details(data.DeviceID);
                // When the device is not found, the type change is skipped silently, but the flow
                // setup below still runs.
                if (pbx != null)
                {
                    pbx.PBXType = data.pbxTypes;
                    pbxmgr.Save(pbx);
                }
            }
            if (data.EnableFLOW)
            {
                var flows = new NetflowManager();
                // The profile is saved before the service is installed and started.
                flows.SaveProfile(data.FLOWIDs, data.AggregateToNetowrks);
                flows.InstallService(null, null);
                flows.RunService();
            }

        }

        public void Setp_4(Step4Model data)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var routesmgr = Routes.Instance(con);
                // The same provider and access code are written to two routes: the first child
                // route loaded with the flag false and the first loaded with it true. First throws
                // InvalidOperationException if either lookup returns nothing.
                var route = routesmgr.GetChilds(0, data.DeviceID, false).First();
                route.CallProviderID = data.SelectedProvider;
                route.AccessCode = data.AccessCode ?? "";
                routesmgr.Save(route);
                var routeint = routesmgr.GetChilds(0, data.DeviceID, true).First();
                routeint.CallProviderID = data.SelectedProvider;
                routeint.AccessCode = data.AccessCode ?? "";
                routesmgr.Save(routeint);
            }
        }

        public void Step_5(Step5Model data)
        {
            if (data.AutoDNPlane)
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                    DNRanges.Instance(con).Add(data.DeviceID, Resource.Default, (int)DNRangeTypeEnum.Telephone, "100", "9999");
            }
        }

        public void Step_7(Step7Model data)
        {
            // Only pKey 2 turns AutoCreateAbonents on. Any other value leaves the device
            // unchanged, and the flag is never turned off here.
            if (data.pKey == 2)
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    var pbxmgr = PBXs.Instance(con);
                    var pbx = pbxmgr.Details(data.DeviceID);
                    if (pbx != null)
                    {
                        pbx.AutoCreateAbonents = true;
                        pbxmgr.Save(pbx);
                    }
                }
        }
    }
}
