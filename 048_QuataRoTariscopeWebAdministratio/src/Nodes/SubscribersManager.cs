using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Mailer;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers.Nodes
{
    /// <summary>
    /// Sorting, column visibility and the cookie section named "Subscribers" come from
    /// CookieBase&lt;Abonent&gt;, and the members after the Private region implement the
    /// export-table contract over ForExport.
    /// </summary>
    public class SubscribersManager : CookieBase<Abonent>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Static and writable, so a change here affects every instance; AddAbonent uses it to turn
        /// dates into the text literals placed inside CREATE_ABONENT, giving a midnight value a
        /// time part of 00:00:00.
        /// </summary>
        public static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";

        /// <summary>
        /// Maps currency ID to display name; it stays null until LoadCurs runs and is then replaced
        /// as a whole on each LoadServicesForCharge call.
        /// </summary>
        private Dictionary<int, string> Curencies;

        /// <summary>
        /// Maps tariff ID to display name; LoadTarifs rebuilds it and overwrites the name of tariff
        /// 1 with FixedRateLocale.
        /// </summary>
        private Dictionary<int, string> Tarifs;

        /// <summary>
        /// Placeholders are node, department and an optional filter fragment; GetSubDepartmets
        /// passes one of ONLY_ACTIVE, ONLY_INACTIVE or an empty string as the third value.
        /// </summary>
        private const string GET_ABONENTS_FOR_NODE_AND_DEPARTMENT = "SELECT * FROM ab_mc_abonents2 WHERE NodeID={0} AND DepartmentID={1} {2}";
        /// <summary>
        /// Placeholders are view name, node, activity filter, search filter and department
        /// restriction; each optional fragment either starts with AND or is empty, so any
        /// combination still forms one valid WHERE clause.
        /// </summary>
        private const string GET_ABONENTS_FOR_NODE = "SELECT * FROM {0} WHERE NodeID={1} {2} {3} {4}";
        /// <summary>
        /// A missing ConnectDate counts as year 1900 and a missing DisconnectDate as year 3000, so
        /// a row with neither date is active; both comparisons are strict against the server clock.
        /// </summary>
        private const string ONLY_ACTIVE = "AND (ISNULL(ConnectDate, '19000101') < GETDATE() AND ISNULL(DisconnectDate, '30000101') > GETDATE())";
        /// <summary>
        /// Complement of ONLY_ACTIVE for normal rows: not yet connected or already disconnected; a
        /// row whose date equals GETDATE exactly matches neither filter.
        /// </summary>
        private const string ONLY_INACTIVE = "AND (ISNULL(ConnectDate, '19000101') > GETDATE() OR ISNULL(DisconnectDate, '30000101') < GETDATE())";
        private const string SEARCH_ABONENTS_FILTER = "AND (FullName LIKE '%' + @Search + '%' OR ID LIKE @Search OR AccountID LIKE '%' + @Search + '%')";
        /// <summary>
        /// Used instead of the subscriber filter when LoadTable works on the DN view; the extension
        /// number matches as a substring.
        /// </summary>
        private const string FILTER_FOR_DNS = "AND DN LIKE '%' + @Search + '%'";
        /// <summary>
        /// Only FullName is a parameter; department, the three dates and node are formatted into
        /// the text, LastEditUser is fixed to dbo, and the trailing SELECT SCOPE_IDENTITY() makes
        /// the new ID the scalar result.
        /// </summary>
        private const string CREATE_ABONENT = "INSERT INTO Abonents(FullName, DepartmentID, ConnectDate, DisconnectDate, LastEditDate, LastEditUser, NodeID) VALUES(@FullName, {0}, '{1}', '{2}', '{3}', 'dbo', {4}) SELECT SCOPE_IDENTITY()";
        /// <summary>
        /// Has a single placeholder; GetDepartments passes NodeID twice and string.Format ignores
        /// the surplus argument.
        /// </summary>
        private const string GET_DEPARTMENTS = "SELECT * FROM Departments WHERE NodeID={0} ORDER BY Name ASC";

        /// <summary>
        /// The four locale strings default to English; FixedRateLocale replaces the name of tariff
        /// 1, and the three column labels are joined into each group key of LoadServicesForCharge.
        /// </summary>
        public string FixedRateLocale { get; set; } = "Fixed rate";
        public string CodeColumnLocale { get; set; } = "Code";
        public string FixedRateColumnLocale { get; set; } = "Rate";
        public string CostColumnLocale { get; set; } = "Cost";

        /// <summary>
        /// Nineteen headers whose index order matches GetCellText cases 0 to 18, ColumnsCount and
        /// the key order in InitColumns; reordering one of them without the others shifts the
        /// export columns.
        /// </summary>
        public string[] ColumnHeaders = new string[] {"Name", "Extension", "Rate plane", "Description", "Information", "Connection date",
			"Disconnection date", "Subscriber type", "Personal code", "Tax code", "Credit", "Debit",
			"Firm code", "Contract ID", "Contract date", "Restriction status", "AccountID", "ID", "Department"};

        /// <summary>
        /// Created on first use of Value, so the style wrapper is not built unless an export asks
        /// for a table or cell style.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// The name passed to the base constructor is the section under which CookieBase keeps this
        /// manager's settings.
        /// </summary>
        public SubscribersManager() : base("Subscribers") { }

        /// <summary>
        /// Returns remaining capacity and the node's own count: Item1 is limit minus the count over
        /// all nodes, Item2 the count for NodeID, both taken from the provider counters when
        /// IsProvider is set. Example: limit 500, total 480, node 30 gives (20, 30); a total above
        /// the limit makes Item1 negative.
        /// </summary>
        public Tuple<int, int> GetNodeSpaceInfo(int NodeID, bool IsProvider, int limit)
        {
            var calculateAmount = 0;
            var calculateAmount2 = 0;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var ctr = Abonents.Instance(con);
                calculateAmount = IsProvider ? ctr.CalculateAmountPro() : ctr.CalculateAmount();
                calculateAmount2 = IsProvider ? ctr.CalculateAmountPro(NodeID) : ctr.CalculateAmount(NodeID);
            }
            return new Tuple<int, int>(limit - calculateAmount, calculateAmount2);
        }

        /// <summary>
        /// Takes the first department returned by Load(NodeID, true), which other methods here
        /// treat as the node's root department; returns null when the load is empty.
        /// </summary>
        public Department GetTopDepartment(int NodeID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Departments.Instance(con).Load(NodeID, true).FirstOrDefault();
            }
        }

        /// <summary>
        /// Loads the department with the given ID and then the list Load returns for it, copying
        /// only ID, ParentID and Name into new objects; any exception is swallowed, so the caller
        /// gets whatever was collected before the failure, possibly an empty list.
        /// </summary>
        public List<Department> GetDepartmentsForTree(int ID)
        {
            var list = new List<Department>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Departments.Instance(connection);
                try
                {
                    foreach (var department in controller.Load(controller.Details(ID)))
                    {
                        list.Add(new Department
                        {
                            ID = department.ID,
                            ParentID = department.ParentID,
                            Name = department.Name
                        });
                    }
                }
                catch { }
            }
            return list;
        }

        /// <summary>
        /// Returns one page of subscribers of a department for the tree view. Source 1 limits to
        /// active rows, 2 to inactive, anything else applies no activity filter; the department
        /// restriction string from AccountsSummaryManager is inserted ahead of DepartmentID with an
        /// AND joiner.
        /// </summary>
        public List<Subscriber> GetAbonentsForTree(int ID, int Skip, int Load, int Source, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            var sub = new Subscriber();
            var list = new List<Subscriber>();

            var source = "";
            switch (Source)
            {
                case 1:
                    source = ONLY_ACTIVE;
                    break;
                case 2:
                    source = ONLY_INACTIVE;
                    break;
                default:
                    break;
            }

            using (var con = TariscopeSettings.Connection.GetConnection())
            {                
                using (var con2 = TariscopeSettings.Connection.GetConnection())
                {
                    // The interpolated string fills the restriction, Skip and Load at once and
                    // turns the doubled braces into {0} and {1}, which string.Format then fills
                    // with the department ID and the filter. Ordering by ID keeps pages stable:
                    // Skip 40 and Load 20 return rows 41 to 60.
                    using (var reader = MSSQL.NewQuery(con, string.Format($"SELECT * FROM ab_mc_abonents2 WHERE {AccountsSummaryManager.GetDepartmentQueryString(IsAdmin, Departments, "AND")} DepartmentID={{0}} {{1}} ORDER BY ID OFFSET {Skip} ROWS FETCH NEXT {Load} ROWS ONLY", ID, source), 30).ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            sub.ID = (int)reader["ID"];
                            // The nullable columns are tested by ordinal and then read by name or
                            // ordinal, so the view's column order decides which value gates each
                            // read.
                            if (reader.GetValue(20) != DBNull.Value)
                            {
                                sub.AccountId = reader.GetValue(20).ToString();
                            }
                            sub.FullName = (string)reader["FullName"];
                            if(reader.GetValue(5) != DBNull.Value)
                            {
                                sub.RestrictStatus = (int)reader["RestrictStatus"];
                            }
                            if (reader.GetValue(6) != DBNull.Value)
                            {
                                sub.Credit = (decimal)reader["Credit"];
                            }
                            if (reader.GetValue(7) != DBNull.Value)
                            {
                                sub.Debit = (decimal)reader["Debit"];
                            }
                            // These columns are cast without a null check, so the view must return
                            // non-null values for them or the cast throws for that row.
                            sub.AbonentType = (int)reader["AbonentType"];
                            sub.Code = (string)reader["Code"];
                            sub.PersonalCode = (string)reader["PersonalCode"];
                            sub.ContractID = (string)reader["ContractID"];
                            if (reader.GetValue(14) != DBNull.Value)
                            {
                                sub.ContractDate = (DateTime)reader["ContractDate"];
                            }
                            sub.Information = (string)reader["Information"];
                            sub.TaxCode = (string)reader["TaxCode"];
                            if (reader.GetValue(17) != DBNull.Value)
                            {
                                sub.FirstDN = (string)reader["FirstDN"];
                            }                     
                            sub.DepartmentID = (int)reader["DepartmentID"];
                            sub.Description = (string)reader["Description"];
                            sub.AbonentPlaneID = (int)reader["AbonentPlaneID"];
                            sub.ConnectDate = (DateTime)reader["ConnectDate"];
                            sub.DisconnectDate = (DateTime)reader["DisconnectDate"];
                            sub.DepartmentName = (string)reader["DepartmentName"];
                            sub.NodeID = (int)reader["NodeID"];

                            list.Add(sub);
                            // A new Subscriber is created after every Add, so each list entry is a
                            // separate object; the first one is created before the loop.
                            sub = new Subscriber();
                        }
                    }
                }

                
            }
            return list;
        }

        /// <summary>
        /// Returns the controller's address list for the subscriber with the given ID; the
        /// connection is disposed as the result leaves the using block.
        /// </summary>
        public List<Address> LoadAbonentAddresses(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controler = Addresses.Instance(con);

                return controler.Load(ID);
            }
        }

        /// <summary>
        /// Inserts the address first, then records the entered parts as dictionary suggestions;
        /// Floor is passed under the FloorNumber key, which SaveToDictionary maps to its Floor
        /// dictionary.
        /// </summary>
        public void AddAbonentAddress(int AbonentID, string Name, string City, string ZipCode, string Area, string Street, string Building, string House, string Floor, string Flat)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controler = Addresses.Instance(con);

                controler.AddAbonentAddress(AbonentID, new Address
                {
                    Area = Area,
                    Building = Building,
                    City = City,
                    Flat = Flat,
                    FloorNumber = Floor,
                    House = House,
                    Name = Name,
                    Street = Street,
                    ZipCode = ZipCode
                });
            }

            // A failure while updating dictionaries is only logged, so the address row already
            // written stays in place.
            try
            {
                SaveToDictionary(new Dictionary<string, object>
                {
                    { "City", City },
                    { "Area", Area },
                    { "ZipCode", ZipCode },
                    { "Street", Street },
                    { "Building", Building },
                    { "House", House },
                    { "FloorNumber", Floor },
                    { "Flat", Flat },
                });
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Same flow as AddAbonentAddress but overwrites the existing address row identified by
        /// AddressID before feeding the dictionaries.
        /// </summary>
        public void UpdateAddress(int AddressID, string Name, string City, string ZipCode, string Area, string Street, string Building, string House, string Floor, string Flat)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controler = Addresses.Instance(con);

                controler.Update(new Address
                {
                    ID = AddressID,
                    Area = Area,
                    Building = Building,
                    City = City,
                    Flat = Flat,
                    FloorNumber = Floor,
                    House = House,
                    Name = Name,
                    Street = Street,
                    ZipCode = ZipCode
                });
            }

            try
            {
                SaveToDictionary(new Dictionary<string, object>
                {
                    { "City", City },
                    { "Area", Area },
                    { "ZipCode", ZipCode },
                    { "Street", Street },
                    { "Building", Building },
                    { "House", House },
                    { "FloorNumber", Floor },
                    { "Flat", Flat },
                });
            }
            catch(Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Joins the subscriber's address names with a comma and space; any exception, including a
        /// failed connection, yields an empty string.
        /// </summary>
        public string AddressesNames(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    var controler = Addresses.Instance(con);
                    var data = controler.LoadNames(ID);

                    return string.Join(", ", data);
                }
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Collects unused extension numbers across every DN range of the node as of now; with a
        /// non-blank Search only numbers containing it, compared case-sensitively, are kept, and a
        /// number free in two ranges appears twice.
        /// </summary>
        public List<string> GetUnusedDNs(string Search, int NodeID)
        {
            var list = new List<string>();

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var RangesController = new DNRanges(con);
                var DNsController = new DNs(con);

                // Each element of the sequence is the free set of one range, computed lazily while
                // the loop runs on the open connection.
                foreach (var item in RangesController.LoadAll(NodeID).Select(dnrange => DNsController.GetFreeDNs(dnrange, DateTime.Now)))
                {
                    if (string.IsNullOrWhiteSpace(Search))
                    {
                        list.AddRange(DNsController.GetFreeDNsAsAbonents(item).Select(dn => dn.FirstDN));
                    }
                    else
                    {
                        list.AddRange(DNsController.GetFreeDNsAsAbonents(item).Where(dn => dn.FirstDN.Contains(Search)).Select(dn => dn.FirstDN));
                    }   
                }
            }

            return list;
        }

        /// <summary>
        /// Updates credit amount and restriction class on an existing department or subscriber
        /// credit row; false when the row is missing or any step throws, true otherwise.
        /// </summary>
        public bool EditCredit(int RowID, bool IsDepartment, decimal Credit, string RestrictClass)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    try
                    {
                        var Controller = DepartmentCredits.Instance(con);
                        var item = Controller.Details(RowID);
                        // A missing row stops the edit before anything is written.
                        if (item is null) return false;


                        item.Credit = Credit;
                        item.RestrictClass = RestrictClass;
                        Controller.Save(item);
                    }
                    catch { return false; }
                }
                else
                {
                    try
                    {
                        var Controller = AbonentCredits.Instance(con);
                        var item = Controller.Details(RowID);
                        if (item is null) return false;


                        item.Credit = Credit;
                        item.RestrictClass = RestrictClass;
                        Controller.Save(item);
                    }
                    catch { return false; }
                }
            }

            return true;
        }
            
        /// <summary>
        /// Builds the credit summary as strings: Available is the total minus parent department
        /// credit, parent subscriber credit and the Credit argument. Example: total 1000, parents
        /// 300 and 200, Credit 100 gives 400; for a department, Distributed adds child department
        /// and child subscriber credit, and for a subscriber it is "-".
        /// </summary>
        public CreditStatsModel GetCreditStats(int ID, int RowID, int CategoryID, decimal Credit, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if(IsDepartment)
                {
                    var creditStat = DepartmentCredits.Instance(con).Stats(ID, RowID, CategoryID);

                    return new CreditStatsModel
                    {
                        Total = creditStat.AllCredit.ToString(),
                        Available = (creditStat.AllCredit - creditStat.ParentDepartmentsCredit - creditStat.ParentAbonentsCredit - Credit).ToString(),
                        Distributed = (creditStat.ChildDepartmentsCredit + creditStat.ChildAbonentsCredit).ToString(),
                    };
                }
                else
                {
                    var creditStat = AbonentCredits.Instance(con).Stats(ID, RowID, CategoryID);

                    return new CreditStatsModel
                    {
                        Total = creditStat.AllCredit.ToString(),
                        Available = (creditStat.AllCredit - creditStat.ParentDepartmentsCredit - creditStat.ParentAbonentsCredit - Credit).ToString(),
                        Distributed = "-",
                    };

                }
            }
        }

        /// <summary>
        /// Both branches return AbonentCredit, so callers read department and subscriber credits
        /// through one type.
        /// </summary>
        public AbonentCredit GetCredit(int ID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    return DepartmentCredits.Instance(con).Details(ID);
                }
                else
                {
                    return AbonentCredits.Instance(con).Details(ID);
                }
            }
        }

        /// <summary>
        /// Deletes the credit row from the department or subscriber table chosen by IsDepartment;
        /// exceptions reach the caller.
        /// </summary>
        public void DeleteCredit(int ID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    DepartmentCredits.Instance(con).Delete(ID);
                }
                else
                {
                    AbonentCredits.Instance(con).Delete(ID);
                }
            }
        }

        /// <summary>
        /// Queues a restrict or unrestrict request for a credit row rather than changing its status
        /// directly; the value passed to AddQueue is the credit row ID, not the department or
        /// subscriber ID.
        /// </summary>
        public void SwitchRestrictStatus(int ID, int NodeID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Limiting.Instance(con);

                if (IsDepartment)
                {
                    // Details is used without a null check here and in the subscriber branch, so
                    // ID must name an existing credit row.
                    var dept = DepartmentCredits.Instance(con).Details(ID);
                    // A NotRestricted or QueueUnrestrict status queues a RestrictDepartment item, and
                    // any other status queues UnrestrictDepartment. One queue item is added for every
                    // PBX of the node.
                    var newQueueType = dept.RestrictStatus == RestrictStatus.NotRestricted || dept.RestrictStatus == RestrictStatus.QueueUnrestrict ?
                        RestrictQueueItemType.RestrictDepartment :
                        RestrictQueueItemType.UnrestrictDepartment;
                    foreach (var pbx in PBXs.Instance(con).Load(NodeID))
                    {
                        controller.AddQueue(pbx.ID, ID, newQueueType);
                    }

                    // The department debit is cleared only when the new queue type is UnrestrictDepartment.
                    if (newQueueType == RestrictQueueItemType.UnrestrictDepartment)
                    {
                        controller.ClearDepartmentDebit(ID);
                    }
                }
                else
                {
                    var abo = AbonentCredits.Instance(con).Details(ID);
                    // For a subscriber, a NotRestricted or QueueUnrestrict status maps to
                    // RestrictSubscriber and any other status maps to UnrestrictSubscriber. Items are
                    // queued on the PBX of each of the subscriber's extensions.
                    var newQueueType = abo.RestrictStatus == RestrictStatus.NotRestricted || abo.RestrictStatus == RestrictStatus.QueueUnrestrict ?
                        RestrictQueueItemType.RestrictSubscriber :
                        RestrictQueueItemType.UnrestrictSubscriber;

                    // Passing true loads every extension of the subscriber; LoadExtensions passes
                    // true for this argument when ActiveOnly is false.
                    foreach (var dn in DNs.Instance(con).Load(abo.AbonentID, true))
                    {
                        controller.AddQueue(dn.PbxId, ID, newQueueType);
                    }

                    // The subscriber debit is cleared only on the UnrestrictSubscriber branch.
                    if (newQueueType == RestrictQueueItemType.UnrestrictSubscriber)
                    {
                        controller.ClearAbonentDebit(ID);
                    }

                }
            }
        }

        /// <summary>
        /// Clears the debit of a department or subscriber credit row directly, with no restriction
        /// queue item.
        /// </summary>
        public void ManualClearDebit(int ID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    Limiting.Instance(con).ClearDepartmentDebit(ID);
                }
                else
                {
                    Limiting.Instance(con).ClearAbonentDebit(ID);
                }
            }
        }

        /// <summary>
        /// Creates a credit row for a department or subscriber; CategoryID 0 is stored as no
        /// category, matching the key 0 that GetCategories reserves for all categories, and a null
        /// RestrictClass becomes empty.
        /// </summary>
        public bool AddCredit(int ID, bool IsDepartment, int CategoryID, decimal Credit, int Type, string RestrictClass)
        {

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    try
                    {
                        var Controller = DepartmentCredits.Instance(con);
                        // Type is cast to RestrictType with no range check, so any integer reaches
                        // the controller; any exception makes the method return false.
                        Controller.Add(ID, CategoryID == 0? default(int?) : CategoryID, Credit, (RestrictType)Type, RestrictClass ?? "");
                    }
                    catch { return false; }
                }
                else
                {
                    try
                    {
                        var Controller = AbonentCredits.Instance(con);
                        Controller.Add(ID, CategoryID == 0 ? default(int?) : CategoryID, Credit, (RestrictType)Type, RestrictClass ?? "");
                    }
                    catch { return false; }
                }
            }

            return true;
        }

        /// <summary>
        /// Starts with key 0 for the caller's label for all categories and adds every stored
        /// category by ID.
        /// </summary>
        public Dictionary<int, string> GetCategories(string AllCategoriesName)
        {
            var result = new Dictionary<int, string>
            {
                { 0, AllCategoriesName }
            };
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // Union removes only identical key-value pairs, so a stored category with ID 0 and
                // a different name would make ToDictionary throw on the duplicate key.
                result = result.Union(Categories.Instance(con).Load().ToDictionary(x => x.ID, y => y.Name)).ToDictionary(x => x.Key, y => y.Value);
            }

            return result;
        }  

        /// <summary>
        /// Returns the credit rows of a department or subscriber as the same AbonentCredit list
        /// type.
        /// </summary>
        public List<AbonentCredit> GetCredits(int ID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    return DepartmentCredits.Instance(con).Load(ID);
                }
                else
                {
                    return AbonentCredits.Instance(con).Load(ID);
                }
            }
        }

        /// <summary>
        /// Returns the department name or subscriber full name, or an empty string when the record
        /// is not found.
        /// </summary>
        public string GetName(int ID, bool IsDepartment)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (IsDepartment)
                {
                    var department = Departments.Instance(con).Details(ID);
                    if (department is not null) return department.Name;
                    else return string.Empty;
                }
                else
                {
                    var abonent = Abonents.Instance(con).Details(ID);
                    if (abonent is not null) return abonent.FullName;
                    else return string.Empty;
                }
            }
        }

        /// <summary>
        /// Always writes the ispublic flag; email and password are written only when non-blank, so
        /// a blank field leaves the stored value as it is.
        /// </summary>
        public void UpdateWebCabinetSettings(int ID, string Email, string Password, bool IsPublic)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);
                var Fields = new Dictionary<string, object>() { { "ispublic", IsPublic } };

                if (!string.IsNullOrWhiteSpace(Email))
                {
                    Fields.Add("EMail", Email);
                }
                // The password is stored under two hash formats, Password and PasswordMVC, both
                // computed from the same plain text.
                if (!string.IsNullOrWhiteSpace(Password))
                {
                    Fields.Add("Password", Abonents.GetPasswordHashString(Password));
                    Fields.Add("PasswordMVC", Abonents.GetPasswordHashStringMVC(Password));
                }

                controller.SaveChanges(ID, Fields);
            }
        }

        /// <summary>
        /// Checks whether an email can be assigned to subscriber ID.
        /// </summary>
        public bool EmailIsFree(int ID, string Email)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var id = Abonents.Instance(con).GetAbonentId(Email);
                // Free when no owner is found or the owner is the same subscriber. Example: for ID
                // 7, a lookup of 7 or 0 gives true and a lookup of 12 gives false.
                return ID == id || !(id > 0);
            }
        }

        /// <summary>
        /// Returns the email and public flag; the subscriber must exist because Details is used
        /// without a null check.
        /// </summary>
        public Tuple<string, bool> GetAbonentWebInfo(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var abonent = Abonents.Instance(con).Details(ID);

                return new Tuple<string, bool>(abonent.EMail, abonent.IsPublic);
            }
        }

        /// <summary>
        /// Moves each listed department under DepartmentID one at a time in list order; a failure
        /// stops the loop with earlier moves already done.
        /// </summary>
        public void MoveDepartment(List<int> IDs, int DepartmentID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Departments.Instance(con);

                foreach (var ID in IDs)
                {
                    controller.MoveTo(ID, DepartmentID);
                }
            }
        }

        /// <summary>
        /// IDs is a comma-separated string parsed by IDsToList, so tokens that are not integers are
        /// skipped silently.
        /// </summary>
        public void MoveAbonent(string IDs, int DepartmentID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);

                foreach (var ID in IDsToList(IDs))
                {
                    controller.MoveTo(ID, DepartmentID);
                }
            }
        }

        /// <summary>
        /// Deletes departments except the node's root; when the root is in the list it is skipped
        /// and the method returns false while the others are still deleted.
        /// </summary>
        public bool DeleteDepartment(List<int> IDs, int NodeID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Departments.Instance(con);
                var result = true;

                foreach (var id in IDs)
                {
                    // The root is looked up again on every iteration; Load must return at least
                    // one department or the indexer throws.
                    if (controller.Load(NodeID, true)[0].ID == id)
                    {
                        result = false; continue;
                    }
                    // Head assignments are removed first, through SaveDepartmentHeads with an
                    // empty list, which opens its own connection.
                    SaveDepartmentHeads(id, "");
                    controller.Delete(id);
                }

                return result;
            }
        }

        /// <summary>
        /// Deletes each subscriber parsed from the comma-separated string by passing the loaded
        /// record to Delete; the result is true whenever no exception occurs.
        /// </summary>
        public bool DeleteAbonent(string IDs)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);

                foreach (var id in IDsToList(IDs))
                {
                    controller.Delete(controller.Details(id));
                }

                return true;
            }
        }

        /// <summary>
        /// Returns the department record for ID from the Departments controller.
        /// </summary>
        public Department GetDepartment(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Departments.Instance(con).Details(ID);
            }
        }

        /// <summary>
        /// The extension text is built by the subscriber model with the same open connection, so
        /// the subscriber must exist.
        /// </summary>
        public string GetExtensions(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Abonents.Instance(con).Details(ID).GetDNs(con);
            }
        }

        /// <summary>
        /// The logins value is wrapped in a one-element object array, so Join returns that single
        /// value's string form.
        /// </summary>
        public string GetIPs(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return string.Join(",", new object[] { Abonents.Instance(con).Details(ID).GetLogins(con) });
            }
        }

        /// <summary>
        /// Returns the auxiliary ID text built by the subscriber model; the subscriber must exist.
        /// </summary>
        public string GetAux(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Abonents.Instance(con).Details(ID).GetAuxIDs(con);
            }
        }

        /// <summary>
        /// Returns the contact phone text built by the subscriber model; the subscriber must exist.
        /// </summary>
        public string GetContacts(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Abonents.Instance(con).Details(ID).GetContactPhones(con);
            }
        }

        /// <summary>
        /// Updates name, description and address of an existing department; false when it is not
        /// found or Save reports no affected rows.
        /// </summary>
        public bool SaveDepartment(int ID, string Name, string Description, string Address)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Departments.Instance(con);
                var dep = controller.Details(ID);
                if (dep is null)
                {
                    return false;
                }
                dep.Name = Name;
                // Null description and address become empty strings, while Name is written as
                // given.
                dep.Description = Description ?? "";
                dep.Address = Address ?? "";

                return controller.Save(dep) > 0;
            }
        }

        /// <summary>
        /// Creates a subscriber in the department and node and returns the new ID.
        /// </summary>
        public int AddAbonent(int DepartmentID, int NodeID, string Name)
        {
            using var con = TariscopeSettings.Connection.GetConnection();
            var controller = Abonents.Instance(con);
            // Connect date is today at midnight, disconnect date the year-3000 value used
            // elsewhere for no end, and last-edit time the current moment.
            var command = controller.GetCustomQuery(string.Format(CREATE_ABONENT,
                    DepartmentID, new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0).ToString(DateTimeISOFormat), new DateTime(3000, 1, 1).ToString(DateTimeISOFormat), DateTime.Now.ToString(DateTimeISOFormat), NodeID));
            command.Parameters.AddWithValue("@FullName", Name ?? "");
            // SCOPE_IDENTITY returns a numeric value, so it is turned into text and parsed; a
            // result of 154 yields 154.
            return int.Parse(command.ExecuteScalar().ToString());
        }

        /// <summary>
        /// Gives a subscriber an AccountId equal to its own ID, only while AccountId is still null,
        /// so a later call does not overwrite an assigned value.
        /// </summary>
        public void SettingAccountId(int id)
        {
            // The ID goes into the text of the WHERE clause while the new value is passed as
            // @AccountId; failures are logged at Info level and not rethrown.
            var Sql = @"UPDATE Abonents SET  
                                    AccountId = @AccountId WHERE ID ='" + id + "' AND AccountId IS NULL";

            try
            {
                using (var myConnection = TariscopeSettings.Connection.GetConnection())
                {
                    var myCommand = new SqlCommand(Sql, myConnection);
                    myCommand.Parameters.AddWithValue("@AccountId", id);
                    myCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Info("An error to set the value for AccountId: {0}", ex.Message.ToString());
            }
        }

        /// <summary>
        /// Returns the IDs of subscribers listed in DepartmentHeads for the department that still
        /// exist in Abonents.
        /// </summary>
        public List<int> GetDepartmentHeads(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var list = new List<int>();
                var cmd = new SqlCommand("Select ID FROM dbo.Abonents WHERE ID = ANY(SELECT SubscriberID FROM dbo.DepartmentHeads WHERE DepartmentID=@departmentID)", con);
                cmd.Parameters.AddWithValue("@departmentID", ID);
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(reader.GetInt32(0));
                    }
                }
                return list;
            }
        }

        /// <summary>
        /// Lists subscribers of the node connected before Date and disconnected after it, both
        /// strictly; unlike ONLY_ACTIVE, rows with a null date do not match because comparison with
        /// NULL is not true.
        /// </summary>
        public List<int> GetAllAbonentsInNode(int ID, DateTime Date)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var list = new List<int>();
                var cmd = new SqlCommand("select ID from Abonents Where ConnectDate < @dt and DisconnectDate > @dt And NodeID=@id", con);
                cmd.Parameters.AddWithValue("@id", ID);
                cmd.Parameters.AddWithValue("@dt", Date);
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(reader.GetInt32(0));
                    }
                }
                return list;
            }
        }

        /// <summary>
        /// Same date window as GetAllAbonentsInNode, additionally requiring dbo.GetPlanForAbonent
        /// at that date to equal PlanID.
        /// </summary>
        public List<int> GetAllAbonentsInNodeWithPlan(int ID, int PlanID, DateTime Date)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var list = new List<int>();
                var cmd = new SqlCommand("select ID from Abonents Where ConnectDate < @dt and DisconnectDate > @dt And NodeID=@id and dbo.GetPlanForAbonent(ID, @dt)=@plan", con);
                cmd.Parameters.AddWithValue("@id", ID);
                cmd.Parameters.AddWithValue("@dt", Date);
                cmd.Parameters.AddWithValue("@plan", PlanID);
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(reader.GetInt32(0));
                    }
                }
                return list;
            }
        }

        /// <summary>
        /// Adds one history entry per subscriber for PlanID starting at From; the true argument
        /// selects subscriber history, as ForAbonent does in the methods below.
        /// </summary>
        public void AddPlanForAbonents(List<int> Abonents, int PlanID, DateTime From)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var Controller = PlanHistory.Instance(con);
                foreach (var ab in Abonents)
                {
                    Controller.Add(ab, PlanID, From, true);
                }
            }
        }

        /// <summary>
        /// Sets PlanID as the current plan of each subscriber. When the current plan is above 1,
        /// the latest entry that has already started is updated in place and keeps its start date;
        /// otherwise, or when no such entry exists, a new entry from 1900 is added.
        /// </summary>
        public void ReplacePlanForAbonents(List<int> Abonents, int PlanID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var Controller = PlanHistory.Instance(con);
                foreach (var ab in Abonents)
                {
                    if (Controller.GetPlanForDate(ab, DateTime.Now, true) > 1)
                    {
                        // Sorting newest first and then filtering to FromDate not after now
                        // selects the entry in force today, skipping entries scheduled for later.
                        var pl = Controller.Load(ab, true).OrderByDescending(x => x.FromDate).Where(x => x.FromDate <= DateTime.Now).FirstOrDefault();
                        if (pl is not null)
                        {
                            Controller.Update(pl.ID, PlanID, pl.FromDate, true);
                            continue;
                        }
                    }
                    Controller.Add(ab, PlanID, new DateTime(1900, 1, 1), true);
                }
            }
        }

        /// <summary>
        /// Replaces the department's heads with the comma-separated subscriber IDs; a blank list
        /// only clears them.
        /// </summary>
        public bool SaveDepartmentHeads(int ID, string IDs)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // The delete runs as its own command before parsing, so a token that int.Parse
                // rejects leaves the department with no heads.
                var cmd = new SqlCommand($"DELETE FROM DepartmentHeads WHERE DepartmentID={ID}", con);
                cmd.ExecuteNonQuery();
                if (string.IsNullOrWhiteSpace(IDs))
                {
                    return true;
                }

                var cmdlist = new List<string>();

                foreach (var i in IDs.Split(','))
                {
                    if (string.IsNullOrWhiteSpace(i)) continue;
                    // Each ID becomes one row tuple. Example: ID 4 and "12, ,15" give "(4, 12),(4,
                    // 15)", the blank token being skipped.
                    cmdlist.Add(string.Format("({0}, {1})", ID, int.Parse(i)));
                }
                if (cmdlist.Count == 0) return true;

                (new SqlCommand("INSERT INTO DepartmentHeads(DepartmentID, SubscriberID) VALUES " + string.Join(",", cmdlist) + ";", con)).ExecuteNonQuery();
                return true;
            }
        }

        /// <summary>
        /// The root is the first department from Load(NodeID, true); an empty load makes the
        /// indexer throw.
        /// </summary>
        public int GetRootDepartmentID(int NodeID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Departments.Instance(con).Load(NodeID, true)[0].ID;
            }
        }

        /// <summary>
        /// Adds a department under DepartmentID, or under the node's root when none is given;
        /// success means Add returned a non-null department.
        /// </summary>
        public bool AddDepartment(int? DepartmentID, int NodeID, string Name)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                if (DepartmentID.HasValue)
                    return Departments.Instance(con).Add(DepartmentID.Value, Name) is not null;
                else
                {
                    var controller = Departments.Instance(con);
                    return controller.Add(controller.Load(NodeID, true)[0].ID, Name) is not null;
                }
            }
        }

        /// <summary>
        /// Updates an existing extension; false when it is not found, otherwise the controller's
        /// Save result.
        /// </summary>
        public bool EditDN(int ID, int PBXID, string DN, string Description, bool FromEnable, bool ToEnable, DateTime From, DateTime To, int PlaneID = 0, int Type = 0)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = DNs.Instance(con);
                var item = controller.Details(ID);
                if (item is null) return false;

                // A disabled bound becomes a sentinel date, 1900 for the start and 3000 for the
                // end, instead of null as in AddNewDN.
                item.FromDate = FromEnable ? From : new DateTime(1900, 1, 1);
                item.ToDate = ToEnable ? To : new DateTime(3000, 1, 1);
                // Plan IDs 0 and 1 are both stored as no plan.
                if (PlaneID == 0 || PlaneID == 1)
                    item.AbonentPlaneID = null;
                else
                    item.AbonentPlaneID = PlaneID;
                item.Description = Description;
                item.PbxId = PBXID;
                item.fc = DN;
                item.NumberType = Type;
                return controller.Save(item);
            }
        }

        public DN GetDN(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DNs.Instance(con).Details(ID);
            }
        }

        /// <summary>
        /// Free when no matching DN exists, returned as 0, or when the match is the DN being
        /// edited. Example: editing 33 with a match of 33 gives true, a match of 40 gives false.
        /// </summary>
        public bool IsDNFree(int DNID, int PBXID, string DN)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var existingID = DNs.Instance(con).FindExistingDn(PBXID, null, DN, null, null);
                return existingID != 0 && DNID != existingID ? false : true;
            }
        }

        /// <summary>
        /// For a new DN any result at or below zero counts as free, whereas the overload above
        /// treats only 0 as no match.
        /// </summary>
        public bool IsDNFree(int PBXID, string DN)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DNs.Instance(con).FindExistingDn(PBXID, null, DN, null, null) <= 0;
            }
        }

        /// <summary>
        /// Inserts the extension first and then fills in its details; when the reload returns null
        /// the method reports false although the row was already inserted.
        /// </summary>
        public bool AddNewDN(int PBXID, int AbonentID, string DN, string Description, bool FromEnable, bool ToEnable, DateTime? From, DateTime? To, int PlaneID = 0, int Type = 0)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = DNs.Instance(con);
                var id = controller.Add(PBXID, AbonentID, DN);
                var item = controller.Details(id);
                if (item is null) return false;

                // Disabled bounds become null here, not the 1900 and 3000 sentinels used by
                // EditDN.
                item.FromDate = FromEnable ? From : null;
                item.ToDate = ToEnable ? To : null;
                if (PlaneID == 0 || PlaneID == 1)
                    item.AbonentPlaneID = null;
                else
                    item.AbonentPlaneID = PlaneID;
                item.Description = Description;
                item.NumberType = Type;
                return controller.Save(item);
            }
        }

        /// <summary>
        /// Lists the free numbers of one DN range as of now, taking the fc text of each.
        /// </summary>
        public List<string> GetFreeDNs(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var RangesController = DNRanges.Instance(con);
                var DNsController = DNs.Instance(con);

                return DNsController.GetFreeDNs(RangesController.Details(ID), DateTime.Now).Select(item => item.fc).ToList();
            }
        }

        /// <summary>
        /// Returns the DN ranges the controller loads for ID.
        /// </summary>
        public List<DNRange> GetRanges(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DNRanges.Instance(con).Load(ID);
            }
        }

        /// <summary>
        /// Marks the extension as the subscriber's primary one and returns the controller's result.
        /// </summary>
        public bool SetupDNAsMain(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DNs.Instance(con).SetPrimary(ID);
            }
        }

        /// <summary>
        /// Any exception, including a failed connection, is reported as false.
        /// </summary>
        public bool DeleteDN(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    return DNs.Instance(con).Delete(ID);
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Loads the subscriber's extensions and adds address text and service count to each before
        /// returning them.
        /// </summary>
        public List<DN> LoadExtensions(int ID, bool ActiveOnly)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // The controller's flag means include all, hence the inversion of ActiveOnly.
                var data = DNs.Instance(con).Load(ID, !ActiveOnly);
                var addresses = Addresses.Instance(con);
                var svcs = DAL.Services.Instance(con);

                foreach (var item in data)
                {
                    var address = addresses.GetDNAddress(item.ID);
                    // Parts are joined with spaces and " - " between house and flat, and only the
                    // ends are trimmed. Example: street Main, house 5, flat 12 and no area, city
                    // or zip give "Main 5 - 12"; with every part empty the text is "-".
                    item.Address = (address.Street + " " + address.House + " - " + address.Flat + " " + address.Area + " " + address.City + " " + address.ZipCode).Trim();
                    item.ServicesCount = svcs.NumberOfServicesOnDn(item.ID);
                }

                return data;
            }
        }

        /// <summary>
        /// Any exception yields an empty list, so callers cannot tell a failure from an empty
        /// history.
        /// </summary>
        public List<PlanHistoryItem> LoadPlansHistory(int ID, bool ForAbonent)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    return PlanHistory.Instance(con).Load(ID, ForAbonent);
                }
            }
            catch
            {
                return new List<PlanHistoryItem>();
            }
        }

        /// <summary>
        /// This and the next two plan-history writes log exceptions and return nothing, so the
        /// caller gets no sign of failure.
        /// </summary>
        public void AddPlanToHistory(int ID, int PlanId, DateTime From, bool ForAbonent)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    PlanHistory.Instance(con).Add(ID, PlanId, From, ForAbonent);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
        }

        public void UpdatePlanInHistory(int ID, int PlanId, DateTime From, bool ForAbonent)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    PlanHistory.Instance(con).Update(ID, PlanId, From, ForAbonent);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
        }

        public void DeletePlan(int ID, bool ForAbonent)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    PlanHistory.Instance(con).Delete(ID, ForAbonent);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
        }

        public void DeleteAddress(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    Addresses.Instance(con).Delete(ID);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
        }

        /// <summary>
        /// Returns null both on error, after logging, and when Details itself returns null.
        /// </summary>
        public Address GetAddress(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    return Addresses.Instance(con).Details(ID);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
            return null;
        }

        public Address GetDNAddress(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    return Addresses.Instance(con).GetDNAddress(ID);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
            return null;
        }

        public Address GetBankAddress(int ID)
        {
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    return Addresses.Instance(con).GetBankAddresss(ID);
                }
            }
            catch (Exception ex) { Logger.Exception(ex); }
            return null;
        }

        /// <summary>
        /// Returns the plan ID in force now for a subscriber or, with ForAbonent false, for the
        /// other owner type PlanHistory supports.
        /// </summary>
        public int GetCurrentPlan(int ID, bool ForAbonent)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return PlanHistory.Instance(con).GetPlanForDate(ID, DateTime.Now, ForAbonent);
            }
        }

        /// <summary>
        /// Loads the owner's whole history and picks the entry with ID Id; null when it does not
        /// belong to that owner.
        /// </summary>
        public PlanHistoryItem GetPlan(int OwnerId, int Id, bool ForAbonent)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return PlanHistory.Instance(con).Load(OwnerId, ForAbonent).Where(x => x.ID == Id).FirstOrDefault();
            }
        }

        public AuxID GetAuxID(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AuxIDs.Instance(con).Details(ID);
            }
        }

        /// <summary>
        /// Updates an existing auxiliary ID; false when not found, otherwise Save's result.
        /// </summary>
        public bool EditAux(int ID, int PBXID, string AuxID, string Type, string Description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AuxIDs.Instance(con);
                var item = controller.Details(ID);
                if (item is null) return false;

                item.PBXID = PBXID;
                // The auxiliary ID text is kept in the fb field.
                item.fb = AuxID;
                item.TelephoneType = Type;
                item.Description = Description;
                return controller.Save(item);
            }
        }

        /// <summary>
        /// Success means the controller returned a positive new ID.
        /// </summary>
        public bool AddAux(int AbonentID, int PBXID, string AuxID, string Type, string Description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AuxIDs.Instance(con).Add(PBXID, AbonentID, AuxID, Description, Type) > 0;
            }
        }

        public bool DeleteAuxID(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AuxIDs.Instance(con).Delete(ID);
            }
        }

        public List<AuxID> LoadAuxiliaryIDs(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AuxIDs.Instance(con).Load(ID);
            }
        }

        /// <summary>
        /// Contacts use a controller created with new rather than Instance, in this and the
        /// following contact methods.
        /// </summary>
        public AbonentContact GetContact(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return (new AbonentContacts(con)).Details(ID);
            }
        }

        public bool EditContact(int ID, string Contact, string Type, string Description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = new AbonentContacts(con);
                var item = controller.Details(ID);
                if (item is null) return false;

                item.Value = Contact;
                item.Type = Type;
                item.Description = Description;
                return controller.Save(item);
            }
        }

        public bool AddContact(int AbonentID, string Contact, string Type, string Description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return (new AbonentContacts(con)).Add(AbonentID, Contact, Type, Description) > 0;
            }
        }

        public bool DeleteContact(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return (new AbonentContacts(con)).Delete(ID);
            }
        }

        public List<AbonentContact> LoadContacts(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // A null load is turned into an empty list.
                return (new AbonentContacts(con)).Load(ID) ?? new List<AbonentContact>();
            }
        }

        /// <summary>
        /// Updates a personal cost entry as either a fixed fee or a factor; the entry must exist
        /// because Details is used without a null check.
        /// </summary>
        public bool EditPersonalCost(int ID, decimal Amount, bool IsFactor, DateTime From)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = ServicesCustomHistory.Instance(con);
                var item = controller.Details(ID);
                // Setting one mode zeroes the other field. Example: Amount 1.5 with IsFactor gives
                // Factor 1.5 and FeeAmount 0.
                if (!IsFactor)
                {
                    item.IsFactor = 0;
                    item.FeeAmount = Amount;
                    item.Factor = decimal.Zero;
                }
                else
                {
                    item.IsFactor = 1;
                    item.Factor = Amount;
                    item.FeeAmount = decimal.Zero;
                }
                item.FromDate = From;
                return controller.Save(item) > 0;
            }
        }

        public ServicesCustomHistoryItem GetPersonalCostInfo(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return ServicesCustomHistory.Instance(con).Details(ID);
            }
        }

        /// <summary>
        /// Adds a personal cost for the subscriber and service behind a charged service row.
        /// </summary>
        public bool AddPersonalCost(int ServiceID, decimal Amount, bool IsFactor, DateTime From)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var asctr = AbonentServices.Instance(con);
                var asvc = asctr.Details(ServiceID);

                var controller = ServicesCustomHistory.Instance(con);

                // The entry is first created with Amount as a fee.
                var id = controller.Add(asvc.AbonentID, asvc.ServiceID, Amount, From);

                // Marks the charged service as using a custom fee, which GetPersonalCost and
                // GetServices read.
                asvc.CustomFeeAmount = 1;
                asctr.Save(asvc);

                // For a factor the new entry is reloaded and switched to factor mode, and the
                // result is that Save's outcome.
                if (IsFactor)
                {
                    var item = controller.Details(id);
                    item.IsFactor = 1;
                    item.Factor = Amount;
                    item.FeeAmount = decimal.Zero;
                    return controller.Save(item) > 0;
                }
                else
                {
                    return id > 0;
                }
            }
        }

        /// <summary>
        /// Deletes a personal cost entry but refuses to remove the last one left for its subscriber
        /// and service, returning false instead.
        /// </summary>
        public bool DeletePersonalCost(int CostID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = ServicesCustomHistory.Instance(con);
                var item = controller.Details(CostID);
                if (item is null) return false;

                var len = controller.Load(item.AbonentID, item.ServiceID, false).Count;
                if (len <= 1) return false;

                return controller.Delete(CostID);
            }
        }

        /// <summary>
        /// Returns null when the charged service is not found, and an empty list when the history
        /// load returns null.
        /// </summary>
        public List<ServicesCustomHistoryItem> GetPersoanlCostHistoryLine(int ID)
        {
            List<ServicesCustomHistoryItem> list = null;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var asvc = AbonentServices.Instance(con).Details(ID);
                if (asvc is null) return null;

                list = ServicesCustomHistory.Instance(con).Load(asvc.AbonentID, asvc.ServiceID, false);
            }

            return list ?? new List<ServicesCustomHistoryItem>();
        }

        /// <summary>
        /// Resets a personal cost back to neutral.
        /// </summary>
        public bool ResetPersonalCost(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var asvc = AbonentServices.Instance(con).Details(ID);
                if (asvc is null) return false;

                var controller = ServicesCustomHistory.Instance(con);

                var list = controller.Load(asvc.AbonentID, asvc.ServiceID, false);
                foreach (var item in list)
                {
                    // Entries starting today or later are removed; earlier history is kept.
                    if (item.FromDate >= new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day))
                        controller.Delete(item);
                }

                // The new entry starts now with factor 1 and no fee, the marker GetPersonalCost
                // treats as having no personal cost; the CustomFeeAmount flag is left as it was.
                var itemnew = controller.Details(controller.Add(asvc.AbonentID, asvc.ServiceID, decimal.Zero, DateTime.Now));
                itemnew.IsFactor = 1;
                itemnew.Factor = decimal.One;
                controller.Save(itemnew);
            }
            return true;
        }

        /// <summary>
        /// Returns the current personal fee, or null when the service is missing, has no custom
        /// fee, or its last history entry is the factor-1 marker written by ResetPersonalCost.
        /// </summary>
        public decimal? GetPersonalCost(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var asvc = AbonentServices.Instance(con).Details(ID);
                if (asvc is null) return null;

                if (asvc.CustomFeeAmount == 1)
                {
                    var list = ServicesCustomHistory.Instance(con).Load(asvc.AbonentID, asvc.ServiceID, false);
                    // Last() throws on an empty history, and which entry is last depends on the
                    // order Load returns.
                    if (list.Last().IsFactor == 1 & list.Last().Factor == decimal.One) return null;
                    else return ServicesCustomHistory.Instance(con).GetFeeAmount(asvc.AbonentID, asvc.ServiceID, DateTime.Now);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Updates amount, description, dates and extension of a charged service; the result is
        /// true whenever the service exists, whatever Save does.
        /// </summary>
        public bool EditSvc(int ID, int DNID, decimal Amount, bool FromEnable, bool ToEnable, string Description, DateTime From, DateTime To)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentServices.Instance(con);
                var asvc = controller.Details(ID);
                if (asvc is null) return false;

                asvc.Amount = Amount;
                asvc.Description = Description;
                asvc.FromDate = FromEnable ? From : default(DateTime?);
                asvc.ToDate = ToEnable ? To : default(DateTime?);
                // A DNID of zero or less detaches the service from any extension.
                asvc.DNID = DNID > 0 ? DNID : default(int?);
                controller.Save(asvc);
            }
            return true;
        }

        /// <summary>
        /// Maps extension ID to number text over all of the subscriber's extensions; duplicate IDs
        /// would make ToDictionary throw.
        /// </summary>
        public Dictionary<int, string> GetDNs(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DNs.Instance(con).Load(ID, true).ToDictionary(x => x.ID, y => y.fc);
            }
        }

        public AbonentService GetService(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AbonentServices.Instance(con).Details(ID);
            }
        }

        public bool DeleteChargedSvc(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                try
                {
                    return AbonentServices.Instance(con).Delete(ID);
                }
                catch { return false; }
            }
        }

        /// <summary>
        /// Charges a service to a subscriber; the dates are set only when enabled and the extension
        /// only when DNID is positive.
        /// </summary>
        public bool ChargeSvc(int AbonentID, int ServiceID, int DNID, decimal Amount, bool FromEnable, bool ToEnable, string Description, DateTime From, DateTime To)
        {
            int newID = 0;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var itm = new AbonentService
                {
                    AbonentID = AbonentID,
                    Amount = Amount,
                    ServiceID = ServiceID,
                    Description = Description
                };
                if (FromEnable) itm.FromDate = From;
                if (ToEnable) itm.ToDate = To;
                if (DNID > 0) itm.DNID = DNID;

                var controller = AbonentServices.Instance(con);

                // Add creates the row and returns its ID, and Save then writes the remaining
                // fields onto that row.
                itm.ID = controller.Add(AbonentID, ServiceID);
                controller.Save(itm);
                newID = itm.ID;
            }
            return newID > 0;
        }

        /// <summary>
        /// Groups chargeable services for the charge dialog by period, with one list of rows per
        /// group.
        /// </summary>
        public Dictionary<string, List<TinyServiceModel>> LoadServicesForCharge()
        {
            // Both lookups are reloaded first because the loop below reads Curencies and Tarifs.
            LoadCurs();
            LoadTarifs();
            var list = new Dictionary<string, List<TinyServiceModel>>();

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var svcs = DAL.Services.Instance(con);
                
                foreach (var item in svcs.Load(true))
                {
                    // Only services that are neither Monthly nor Application can be charged
                    // here.
                    if (item.Active && item.Period != ServicePeriodEnum.EveryMonth && item.Period != ServicePeriodEnum.Application)
                    {
                        var cost = "-";
                        // The key joins the period name and the three column labels with "|"; with
                        // default labels an Auto service lands in "Auto|Code|Rate|Cost".
                        var key = item.Period.ToString() + "|" + CodeColumnLocale + "|" + FixedRateColumnLocale + "|" + CostColumnLocale;
                        if (item.Period != ServicePeriodEnum.Auto)
                        {
                            try
                            {
                                // DateTime(0) is the minimum DateTime value; a missing currency or
                                // any error leaves the cost as "-".
                                cost = svcs.GetFeeAmount(item.ID, new DateTime(0)) + " " + Curencies[item.CurrencyID];
                            }
                            catch { }
                        }
                        if (!list.ContainsKey(key))
                        {
                            list.Add(key, new List<TinyServiceModel>());
                        }
                        // The tariff lookup is not guarded, so a service whose TarifID is absent
                        // from Tarifs throws KeyNotFoundException.
                        list[key].Add(new TinyServiceModel
                        {
                            ID = item.ID,
                            Code = item.Code,
                            Cost = cost,
                            Name = item.Name,
                            Tarif = Tarifs[item.TarifID]
                        });
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Renames the document to the file-name part of the path and uploads the file's content;
        /// nothing happens when the record is missing.
        /// </summary>
        public void ReplaceDocument(int ID, string FileName)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);
                var item = controller.Details(ID);
                if (item is null) return;

                item.Name = System.IO.Path.GetFileName(FileName);
                controller.Save(item);

                // The record is saved before the upload, and the local file is not deleted here,
                // unlike the upload methods below.
                controller.UploadBlob(ID, FileName);
            }
        }

        public bool DeleteDocument(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AbonentDocuments.Instance(con).Delete(ID);
            }
        }

        /// <summary>
        /// Creates a document record of type 1 for the subscriber, uploads the file and returns the
        /// new ID.
        /// </summary>
        public int UploadDocumentOnly(int ID, string FilePath)
        {
            var item = new AbonentDocument
            {
                AbonentID = ID,
                Name = System.IO.Path.GetFileName(FilePath),
                DocumentType = 1,
            };
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);
                item.ID = controller.Add(item);

                controller.UploadBlob(item.ID, FilePath);
            }

            // The local file is deleted only after the upload returns; if the upload throws, the
            // file stays.
            if (System.IO.File.Exists(FilePath))
            {
                System.IO.File.Delete(FilePath);
            }
            return item.ID;
        }

        /// <summary>
        /// Adds the caller's record, writes the new ID back into Settings, uploads the file and
        /// then deletes the local file.
        /// </summary>
        public int UploadDocumentWithSettings(string FilePath, AbonentDocument Settings)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);

                Settings.ID = controller.Add(Settings);

                controller.UploadBlob(Settings.ID, FilePath);
            }

            if (System.IO.File.Exists(FilePath))
            {
                System.IO.File.Delete(FilePath);
            }
            return Settings.ID;
        }

        public int UpdateDocumentWithSettings(AbonentDocument Settings)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);
                controller.Save(Settings);
            }

            return Settings.ID;
        }

        /// <summary>
        /// Replaces both metadata and content of an existing document, taking the name from the
        /// file path.
        /// </summary>
        public int UpdateDocumentWithSettings(string FilePath, AbonentDocument Settings)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);

                // The name is set on the caller's object, so the change is visible to the caller
                // after the call.
                Settings.Name = System.IO.Path.GetFileName(FilePath);
                controller.Save(Settings);

                controller.UploadBlob(Settings.ID, FilePath);
            }

            if (System.IO.File.Exists(FilePath))
            {
                System.IO.File.Delete(FilePath);
            }
            return Settings.ID;
        }
        public AbonentDocument GetDocument(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AbonentDocuments.Instance(con).Details(ID);
            }
        }

        /// <summary>
        /// Returns whatever DownloadBlob returns for the document and file name.
        /// </summary>
        public string DownloadDocument(int ID, string FileName)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = AbonentDocuments.Instance(con);

                return controller.DownloadBlob(ID, FileName);
            }
        }

        /// <summary>
        /// The newest documents come first, ordered by ID.
        /// </summary>
        public List<AbonentDocument> GetDocuments(int ID)
        {
            var list = new List<AbonentDocument>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                list = AbonentDocuments.Instance(con).Load(ID);
            }
            // A null load would throw here when sorted.
            return list.OrderByDescending(x => x.ID).ToList();
        }

        /// <summary>
        /// Renames a document type; any exception yields false.
        /// </summary>
        public bool RenameFileType(int ID, string Name)
        {
            bool result = false;
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    result = AbonentDocuments.Instance(con).DocumentTypeSave(ID, Name);
                }
            }
            catch { result = false; }
            return result;
        }

        public bool DeleteFileType(int ID)
        {
            bool result = false;
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    result = AbonentDocuments.Instance(con).DocumentTypeDelete(ID);
                }
            }
            catch { result = false; }
            return result;
        }


        /// <summary>
        /// Returns document types by ID, limited to editable ones when editableOnly is set.
        /// </summary>
        public Dictionary<int, string> GetFileTypes(bool editableOnly)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return AbonentDocuments.Instance(con).DocumentTypes(editableOnly);
            }
        }

        public void AddFileType(string Type)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                AbonentDocuments.Instance(con).DocumentTypeAdd(Type);
            }
        }


        /// <summary>
        /// Copies subscriber OriginId as of Date and returns the new ID; with TransferBalance the
        /// balance moves to the copy.
        /// </summary>
        public int CreateCopy(int OriginId, DateTime Date, bool TransferBalance)
        {
            int newID = 0;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);
                newID = controller.Copy(controller.Details(OriginId), Date);

                if (TransferBalance && newID > 0)
                {
                    var ctr = Accounts.Instance(con);
                    var state = ctr.GetAccountSummary(OriginId, Date);
                    // Nothing is posted when the end debt is zero.
                    if(state.EndDebt != decimal.Zero)
                    {
                        // Two opposite payments move the debt. Example: EndDebt 250 posts 250 on
                        // the original and -250 on the copy, both dated Date.
                        ctr.AddPayment(OriginId, Date, state.EndDebt, Resource.TransferBalance, "Tariscope", 0);
                        ctr.AddPayment(newID, Date, -state.EndDebt, Resource.TransferBalance, "Tariscope", 0);
                    }
                }
            }

            return newID;
        }

        /// <summary>
        /// Returns the last 100 account history items of every type.
        /// </summary>
        public List<AccountItem> GetBill(int ID)
        {
            List<AccountItem> list;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                list = Accounts.Instance(con).GetLastAccountHistory(ID, 100, AccountHistoryItemType.All);
            }

            return list;
        }

        public DamagedDN GetDamage(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return (new DamagedDNs(con)).Details(ID);
            }
        }

        public bool DeleteDamage(int ID)
        {
            var result = false;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                result = (new DamagedDNs(con)).Delete(ID);
            }

            return result;
        }

        /// <summary>
        /// A null description is stored as empty; success means Add returned a positive ID.
        /// </summary>
        public bool AddDamage(int DNID, DateTime From, DateTime To, string Description)
        {
            var result = false;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                result = (new DamagedDNs(con)).Add(DNID, From, To, Description ?? "") > 0;
            }

            return result;
        }

        /// <summary>
        /// Updates an existing damage record; false when not found, otherwise Save's result.
        /// </summary>
        public bool EditDamage(int ID, int DNID, DateTime From, DateTime To, string Description)
        {
            var result = false;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = (new DamagedDNs(con));
                var item = controller.Details(ID);
                if (item is null) return false;

                item.DNID = DNID;
                item.FromDate = From;
                item.ToDate = To;
                item.Description = Description;
                result = controller.Save(item);
            }

            return result;
        }

        public List<DamagedDN> GetDamages(int ID)
        {
            List<DamagedDN> list;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                list = (new DamagedDNs(con)).Load(ID);
            }

            return list;
        }

        /// <summary>
        /// Maps PBX ID to name for the node; a repeated ID would make Add throw.
        /// </summary>
        public Dictionary<int, string> GetPBXs(int NodeID)
        {
            var result = new Dictionary<int, string>();

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in PBXs.Instance(con).Load(NodeID))
                {
                    result.Add(item.ID, item.Name);
                }
            }

            return result;
        }

        /// <summary>
        /// Lists the subscriber's charged services with fees formatted for display.
        /// </summary>
        public List<AbonentService> GetServices(int ID)
        {

            var list = new List<AbonentService>();

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var ctr = ServicesCustomHistory.Instance(con);
                var svcs = DAL.Services.Instance(con);
                // The stored property must parse as a boolean, and bool.Parse throws for any other
                // text.
                var isActive = bool.Parse(DAL.Properties.GetProperty(con, "SHOWACTIVESERVICEONLY"));
                // The controller's flag is the inverse of show-active-only, as with DN loading.
                foreach (var item in AbonentServices.Instance(con).Load(ID, !isActive, null, true))
                {
                    // Auto services get "-" for both fees.
                    if (svcs.Details(item.ServiceID).Period == ServicePeriodEnum.Auto)
                    {
                        item.CurrentFeeAmount = "-";
                        item.TotalFeeAmount = "-";
                    }
                    else
                    {
                        // The first argument tells the lookup whether the service uses a custom
                        // fee.
                        var amount = ctr.GetCurrentFeeAmount(item.CustomFeeAmount == 1, item.ServiceID, item.AbonentID);

                        // Math.Round uses banker's rounding by default: a fee of 3.456 gives
                        // "3.46", and 2.345 gives "2.34".
                        item.CurrentFeeAmount = Math.Round(amount, 2).ToString();
                        item.TotalFeeAmount = Math.Round((amount * item.Amount), 2).ToString();
                    }
                    // Amount is rounded only after the total is computed, so the total uses the
                    // unrounded amount; fee 3.456 and amount 2 give a total of "6.91".
                    item.Amount = Math.Round(item.Amount, 2);
                    list.Add(item);
                }
            }

            return list;
        }

        /// <summary>
        /// The property is written by ServicesSetActiveOnlyProperty as bool.ToString, "True" or
        /// "False", which bool.Parse reads back.
        /// </summary>
        public bool ServicesGetActiveOnlyProperty()
        {
            using var con = TariscopeSettings.Connection.GetConnection();
            return bool.Parse(DAL.Properties.GetProperty(con, "SHOWACTIVESERVICEONLY"));
        }

        public void ServicesSetActiveOnlyProperty(bool Value)
        {
            using var con = TariscopeSettings.Connection.GetConnection();
            DAL.Properties.SetProperty(con, "SHOWACTIVESERVICEONLY", Value.ToString(), "SHOWACTIVE");
        }

        /// <summary>
        /// Returns the balance and the date of the latest payment.
        /// </summary>
        public Tuple<decimal, DateTime> GetAbonentAccountState(int ID)
        {
            decimal balance = new decimal();

            DateTime last;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Accounts.Instance(con);

                // The balance is the negated end debt, so an end debt of 120 shows as -120.
                balance = -controller.GetAccountSummary(ID, DateTime.Now).EndDebt;

                var lst = controller.GetLastAccountHistory(ID, 1, AccountHistoryItemType.Payments);
                // With no payments the date is the 1900 sentinel.
                last = lst.Count > 0 ? lst[0].RecDate : new DateTime(1900, 1, 1);
            }

            return new Tuple<decimal, DateTime>(balance, last);
        }

        /// <summary>
        /// Saves only the dates that have a value; with none the method returns before opening a
        /// connection.
        /// </summary>
        public void SaveDates(int ID, DateTime? From, DateTime? To, DateTime? Contract, DateTime? Birthday)
        {
            var Fields = new Dictionary<string, object>();

            if (From.HasValue)
            {
                Fields.Add("connectdate", From.Value);
            }

            if (To.HasValue)
            {
                var dt = DateTime.Parse(To.Value.ToString());

                // Any year but the sentinel 3000 gets 23:59:59 added so the subscriber stays
                // connected through that day; a midnight value becomes 23:59:59 of the same day.
                if (dt.Year != 3000)
                {
                    var add = new TimeSpan(23, 59, 59);
                    dt = dt.Add(add);
                }

                Fields.Add("disconnectdate", dt);
            }

            if (Contract.HasValue)
            {
                Fields.Add("contractdate", Contract.Value);
            }

            if (Birthday.HasValue)
            {
                Fields.Add("birthday", Birthday.Value);
            }

            if (Fields.Count == 0)
            {
                return;
            }

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);
                controller.SaveChanges(ID, Fields);
            }
        }

        /// <summary>
        /// Saves arbitrary subscriber fields after removing double quotes from the keys and feeding
        /// the values to the lookup dictionaries.
        /// </summary>
        public void Save(int ID, Dictionary<string, object> Fields)
        {
            if (Fields.Count == 0)
            {
                return;
            }

            var fieldsMod = new Dictionary<string, object>();
            foreach(var item in Fields)
            {
                // Example: the key "\"City\"" becomes City; two keys that differ only by quotes
                // make Add throw.
                fieldsMod.Add(item.Key.Replace("\"", ""), item.Value);
            }

            // Dictionary feeding happens before the database write, so a failure here stops the
            // save.
            SaveToDictionary(fieldsMod);


            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var controller = Abonents.Instance(con);
                controller.SaveChanges(ID, fieldsMod);
            }
        }

        /// <summary>
        /// Sets the public flag on every subscriber returned by ab_getabonentsfordepartment for the
        /// department, one SaveChanges call per subscriber.
        /// </summary>
        public void UpdatePublic(int DepratmentID, bool State)
        {
            var Fields = new Dictionary<string, object>() { { "ispublic", State } };

            var list = new List<int>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // The department ID is formatted into the query text, and the result column is
                // parsed with TryParse so values that are not integers are skipped.
                using (var cmd = MSSQL.NewQuery(con, string.Format($"SELECT ID FROM dbo.ab_getabonentsfordepartment({DepratmentID})"), 30))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id;
                            if (int.TryParse(reader[0].ToString(), out id))
                            {
                                list.Add(id);
                            }
                        }
                    }
                }

                var controller = Abonents.Instance(con);
                foreach (var ID in list)
                {
                    controller.SaveChanges(ID, Fields);
                }
            }
        }

        /// <summary>
        /// Sends new web-cabinet passwords to the department's subscribers and returns how many
        /// were sent successfully.
        /// </summary>
        public async Task<int> GeneratePasswordAndSend(int DepratmentID)
        {
            var result = 0;

            var list = new List<int>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                using (var cmd = MSSQL.NewQuery(con, string.Format($"SELECT ID FROM dbo.ab_getabonentsfordepartment({DepratmentID})"), 30))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id;
                            if (int.TryParse(reader[0].ToString(), out id))
                            {
                                list.Add(id);
                            }
                        }
                    }
                }

                // The mail configuration is loaded and decrypted once, and one client serves every
                // subscriber.
                var config = ConfigurationLoader.Load<Mailer.Models.MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                config.Decrypt();
                var client = new Mailer.Mailer(config);

                // Sends are awaited one at a time on the same open connection.
                foreach (var ID in list)
                {
                    if (await GeneratePasswordAndSend(ID, con, PASettings.Instance.TariscopePublicUrl, client))
                    {
                        result++;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Same as the department overload but for an explicit ID list.
        /// </summary>
        public async Task<int> GeneratePasswordAndSend(List<int> IDs)
        {
            var result = 0;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var config = ConfigurationLoader.Load<Mailer.Models.MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                config.Decrypt();
                var client = new Mailer.Mailer(config);

                foreach (var ID in IDs)
                {
                    if (await GeneratePasswordAndSend(ID, con, PASettings.Instance.TariscopePublicUrl, client))
                    {
                        result++;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Returns restriction groups from group 0 with a "-" entry appended last, available to the
        /// UI as a no-restriction choice.
        /// </summary>
        public List<RestrictionGroup> GetRestrictions()
        {
            var list = new List<RestrictionGroup>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                list = RestrictionClasses.Instance(con).RestrictionGroupDetails(0);
            }
            list.Add(new RestrictionGroup() { Name = "-" });
            return list;
        }

        /// <summary>
        /// Loads all subscribers of a node, or all extensions when IsDNs is set, with optional
        /// activity, search and department filters.
        /// </summary>
        public List<Subscriber> LoadTable(int NodeID, int Source, bool IsDNs, string Search, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            var sub = new Subscriber();
            var list = new List<Subscriber>();

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var source = "";
                switch (Source)
                {
                    case 1:
                        source = ONLY_ACTIVE;
                        break;
                    case 2:
                        source = ONLY_INACTIVE;
                        break;
                    default:
                        break;
                }

                // Administrators get no department restriction; others get AND followed by the
                // restriction string built with an empty joiner.
                var asAdmin = IsAdmin ? "" : "AND " + AccountsSummaryManager.GetDepartmentQueryString(IsAdmin, Departments, "");

                var searchString = "";
                if(!string.IsNullOrWhiteSpace(Search))
                {
                    // A "?" after the first character switches to extension search and cuts the
                    // text at the last "?". Example: "5012?" searches extensions for 5012; "?abc"
                    // is not switched because the index is 0.
                    if(Search.LastIndexOf("?") > 0)
                    {
                        IsDNs = true;
                        Search = Search.Substring(0, Search.LastIndexOf("?"));
                    }
                }

                // The check is repeated because cutting at "?" can leave an empty string, in which
                // case no search filter is added.
                if (!string.IsNullOrWhiteSpace(Search))
                {
                    if (!IsDNs)
                    {
                        searchString = SEARCH_ABONENTS_FILTER;
                    }
                    else
                    {
                        searchString = FILTER_FOR_DNS;
                    }
                }

                // The view follows IsDNs; in the DN view every row is one extension, so a
                // subscriber with several extensions appears once per extension.
                var command = Abonents.Instance(con).GetCustomQuery(string.Format(GET_ABONENTS_FOR_NODE, IsDNs? "ab_mc_dns2" : "ab_mc_abonents2", NodeID, source, searchString, asAdmin));
                // @Search is bound only when a search fragment is in the query.
                if (!string.IsNullOrEmpty(searchString))
                {
                    command.Parameters.AddWithValue("@Search", Search);
                }
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        sub.ID = (int)reader["ID"];
                        if(reader.GetValue(20) != DBNull.Value)
                        {
                            sub.AccountId = reader.GetValue(20).ToString();
                        }
                        sub.FullName = (string)reader["FullName"];
                        if(reader.GetValue(5) != DBNull.Value)
                        {
                            sub.RestrictStatus = (int)reader["RestrictStatus"];
                        }
                        if(reader.GetValue(6) != DBNull.Value)
                        {
                            sub.Credit = (decimal)reader["Credit"];
                        }
                        if(reader.GetValue(7) != DBNull.Value)
                        {
                            sub.Debit = (decimal)reader["Debit"];
                        }
                        sub.AbonentType = (int)reader["AbonentType"];
                        sub.Code = (string)reader["Code"];
                        sub.PersonalCode = (string)reader["PersonalCode"];
                        sub.ContractID = (string)reader["ContractID"];
                        if(reader.GetValue(14) != DBNull.Value)
                        {
                            sub.ContractDate = (DateTime)reader["ContractDate"];
                        }
                        sub.Information = (string)reader["Information"];
                        sub.TaxCode = (string)reader["TaxCode"];
                        // DN rows take number, description and plan from DN-specific columns.
                        if (IsDNs)
                        {
                            if(reader.GetValue(17) != DBNull.Value)
                            {
                                sub.FirstDN = (string)reader["DN"];
                            }
                            // The department ID is fixed at 1 for DN rows rather than read from
                            // the view.
                            sub.DepartmentID = 1;
                            sub.Description = (string)reader["DNDescription"];
                            sub.AbonentPlaneID = (int)reader["DNPlaneID"];
                        }
                        else
                        {
                            if (reader.GetValue(17) != DBNull.Value)
                            {
                                sub.FirstDN = (string)reader["FirstDN"];
                            }                     
                            sub.DepartmentID = (int)reader["DepartmentID"];
                            sub.Description = (string)reader["Description"];
                            sub.AbonentPlaneID = (int)reader["AbonentPlaneID"];
                        }
                        sub.ConnectDate = (DateTime)reader["ConnectDate"];
                        sub.DisconnectDate = (DateTime)reader["DisconnectDate"];
                        sub.DepartmentName = (string)reader["DepartmentName"];
                        sub.NodeID = (int)reader["NodeID"];

                        list.Add(sub);
                        sub = new Subscriber();
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Returns the subscriber record for ID, or whatever Details returns when none exists.
        /// </summary>
        public Abonent GetAbonent(int ID)
        {
            Abonent abonent;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                abonent = Abonents.Instance(con).Details(ID);
            }

            return abonent;
        }

        /// <summary>
        /// Maps department ID to name for the node; the SQL orders by name, but the result is
        /// returned as a dictionary keyed by ID.
        /// </summary>
        public Dictionary<int, string> GetDepartments(int NodeID)
        {
            Dictionary<int, string> depts;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // The department rows are read through the subscriber controller's custom query.
                var cmd = Abonents.Instance(con).GetCustomQuery(string.Format(GET_DEPARTMENTS, NodeID, NodeID));
                var list = new List<Department>();
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(new Department(reader));
                    }
                }
                depts = list.ToDictionary(y => y.ID, x => x.Name);
            }

            return depts;
        }

        public Dictionary<int, string> GetRatePlans()
        {
            Dictionary<int, string> plans;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                plans = Planes.Instance(con).LoadDetails().ToDictionary(x => x.ID, y => y.Name);
            }

            return plans;
        }

        /// <summary>
        /// Same as GetRatePlans, optionally adding an entry 0 with an empty name.
        /// </summary>
        public Dictionary<int, string> GetRatePlans2(bool WithZero = false)
        {
            Dictionary<int, string> plans = null;

            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                plans = Planes.Instance(con).LoadDetails().ToDictionary(x => x.ID, y => y.Name);
            }

            if (WithZero)
            {
                // Add throws when a stored plan already has ID 0.
                plans.Add(0, string.Empty);
            }

            return plans;
        }

        #region Private

        /// <summary>
        /// One key per export column in ColumnHeaders order; only name, extension, rate plan and
        /// account are visible by default.
        /// </summary>
        public override void InitColumns()
        {
            this.Columns = new Dictionary<string, bool>
            {
                {"name",    true},
                {"ext",     true},
                {"rate",    true},
                {"desc",    false},
                {"info",    false},
                {"conn",    false},
                {"dicon",   false},
                {"type",    false},
                {"code",    false},
                {"tax",     false},
                {"cred",    false},
                {"debi",    false},
                {"firm",    false},
                {"contr",   false},
                {"contrdt", false},
                {"restst",  false},
                {"account", true},
                {"id",      false},
                {"depname", false}
            };
        }

        /// <summary>
        /// Sorts by SortColumnName in the direction IsAsc gives; an unknown name returns the same
        /// list unchanged.
        /// </summary>
        public override List<Abonent> Sort(List<Abonent> list)
        {
            switch (SortColumnName)
            {
                case "Name":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.FullName).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.FullName).ToList<Abonent>();
                case "FirstDN":
                    // DN-based rows carry the number in Fields under DN, which is preferred over
                    // FirstDN when present.
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Fields.ContainsKey("DN") ? item.Fields["DN"]?.ToString() : item.FirstDN).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Fields.ContainsKey("DN") ? item.Fields["DN"]?.ToString() : item.FirstDN).ToList<Abonent>();
                case "AbonentPlaneID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentPlaneID).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.AbonentPlaneID).ToList<Abonent>();
                case "Description":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Description).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Description).ToList<Abonent>();
                case "Information":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Information).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Information).ToList<Abonent>();
                case "ConnectDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ConnectDate).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.ConnectDate).ToList<Abonent>();
                case "DisconnectDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DisconnectDate).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.DisconnectDate).ToList<Abonent>();
                case "AbonentType":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentType).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.AbonentType).ToList<Abonent>();
                case "PersonalCode":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.PersonalCode).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.PersonalCode).ToList<Abonent>();
                case "TaxCode":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.TaxCode).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.TaxCode).ToList<Abonent>();
                case "Credit":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Credit).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Credit).ToList<Abonent>();
                case "Debit":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Debit).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Debit).ToList<Abonent>();
                case "Code":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Code).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.Code).ToList<Abonent>();
                case "ContractID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ContractID).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.ContractID).ToList<Abonent>();
                case "ContractDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ContractDate).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.ContractDate).ToList<Abonent>();
                case "RestrictStatus":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.RestrictStatus).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.RestrictStatus).ToList<Abonent>();
                case "uid":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.uid).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.uid).ToList<Abonent>();
                case "GetAccountId":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.GetAccountId).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.GetAccountId).ToList<Abonent>();
                case "ID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ID).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.ID).ToList<Abonent>();
                case "DepartmentName":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DepartmentName).ToList<Abonent>();
                    else
                        return list.OrderBy(item => item.DepartmentName).ToList<Abonent>();
                // Any other column name leaves the input order as it is.
                default:
                    return list;
            }
        }

        /// <summary>
        /// Subscriber version of Sort; it has no uid case, so that name falls through to the
        /// unsorted default.
        /// </summary>
        public List<Subscriber> Sort2(List<Subscriber> list)
        {
            switch (SortColumnName)
            {
                case "Name":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.FullName).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.FullName).ToList<Subscriber>();
                case "FirstDN":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.FirstDN).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.FirstDN).ToList<Subscriber>();
                case "AbonentPlaneID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentPlaneID).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.AbonentPlaneID).ToList<Subscriber>();
                case "Description":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Description).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.Description).ToList<Subscriber>();
                case "Information":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Information).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.Information).ToList<Subscriber>();
                case "ConnectDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ConnectDate).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.ConnectDate).ToList<Subscriber>();
                case "DisconnectDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DisconnectDate).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.DisconnectDate).ToList<Subscriber>();
                case "AbonentType":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentType).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.AbonentType).ToList<Subscriber>();
                case "PersonalCode":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.PersonalCode).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.PersonalCode).ToList<Subscriber>();
                case "TaxCode":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.TaxCode).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.TaxCode).ToList<Subscriber>();
                case "Credit":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Credit).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.Credit).ToList<Subscriber>();
                case "Debit":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Debit).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.Debit).ToList<Subscriber>();
                case "Code":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Code).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.Code).ToList<Subscriber>();
                case "ContractID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ContractID).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.ContractID).ToList<Subscriber>();
                case "ContractDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ContractDate).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.ContractDate).ToList<Subscriber>();
                case "RestrictStatus":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.RestrictStatus).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.RestrictStatus).ToList<Subscriber>();
                // AccountId is text here, so values sort as strings: "10" comes before "9".
                case "GetAccountId":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AccountId).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.AccountId).ToList<Subscriber>();
                case "ID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ID).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.ID).ToList<Subscriber>();
                case "DepartmentName":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DepartmentName).ToList<Subscriber>();
                    else
                        return list.OrderBy(item => item.DepartmentName).ToList<Subscriber>();
                default:
                    return list;
            }
        }

        /// <summary>
        /// Parses a comma-separated ID string, skipping tokens that are not integers; null or blank
        /// input gives an empty list.
        /// </summary>
        public List<int> IDsToList(string IDs)
        {
            var list = new List<int>();

            if (string.IsNullOrWhiteSpace(IDs))
            {
                return list;
            }

            foreach (var dataID in IDs.Split(','))
            {
                int ID;
                // TryParse accepts surrounding whitespace, so "3, x,7,,9" gives 3, 7 and 9.
                if (int.TryParse(dataID, out ID))
                {
                    list.Add(ID);
                }
            }

            return list;
        }

        /// <summary>
        /// Builds a department tree node recursively, depth first, with its subscribers and
        /// subdepartments.
        /// </summary>
        private SubscribersTreeTableModel GetSubDepartmets(int NodeID, int DepartmentID, string Source, Departments d, Abonents a, bool IsAdmin, List<int> AllowedDepartments)
        {
            var dept = d.Details(DepartmentID);
            var dtm = new SubscribersTreeTableModel
            {
                DepartmentID = dept.ID,
                DepartmentName = dept.Name,
                ParentID = dept.ParentID
            };

            // Subscribers are loaded only for permitted departments, but children are visited
            // regardless, so a permitted department below a forbidden one still shows its
            // subscribers.
            if(IsAdmin || AllowedDepartments.Contains(dept.ID))
            {
                using (var reader = a.GetCustomQuery(string.Format(GET_ABONENTS_FOR_NODE_AND_DEPARTMENT, NodeID, DepartmentID, Source)).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        dtm.Abonents.Add(new Abonent(reader, false));
                    }
                }
            }

            // Each child department gets its own query and recursive call on the same controllers
            // and connection.
            foreach (var dep in d.Load(dept))
            {
                dtm.Departments.Add(GetSubDepartmets(NodeID, dep.ID, Source, d, a, IsAdmin, AllowedDepartments));
            }

            return dtm;
        }

        /// <summary>
        /// Adds non-blank values of known fields as new entries in the lookup dictionaries unless
        /// they already exist.
        /// </summary>
        private void SaveToDictionary(Dictionary<string, object> Fields)
        {
            // Maps field key to dictionary name; only FloorNumber maps to a different name, Floor.
            var col = new Dictionary<string, string>
            {
                    { "privilegesinfo", "privilegesinfo" },
                    { "privilegesdiscount", "privilegesdiscount" },
                    { "City", "City" },
                    { "Area", "Area" },
                    { "ZipCode", "ZipCode" },
                    { "Street", "Street" },
                    { "Building", "Building" },
                    { "House", "House" },
                    { "FloorNumber", "Floor" },
                    { "Flat", "Flat" },
            };
            var dm = new DictionaryManager();
            dm.LoadDictionaries();

            foreach (var item in Fields)
            {
                // Every "2" in the key is removed, so City2 is treated as City.
                var key = item.Key.Replace("2", "");
                if (col.ContainsKey(key))
                {
                    // The existence check compares exact text with the values of the dictionary
                    // named by the normalized key, and the value is added to the dictionary named
                    // in col.
                    if (!string.IsNullOrWhiteSpace(item.Value?.ToString()) && dm.GetValues(key).FirstOrDefault(x => x.Value == item.Value.ToString()) == null)
                    {
                        dm.AddValue(col[key], item.Value.ToString(), false);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces Curencies with all currency names keyed by ID.
        /// </summary>
        private void LoadCurs()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Curencies = CurrencyNames.Instance(con).Load().ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// Replaces Tarifs with all tariff names keyed by ID.
        /// </summary>
        private void LoadTarifs()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Tarifs = DAL.Tarifs.Instance(con).Load().ToDictionary(x => x.ID, y => y.Name);
            }
            // Tariff 1 is shown under FixedRateLocale instead of its stored name.
            if (Tarifs.ContainsKey(1))
            {
                Tarifs[1] = FixedRateLocale;
            }
        }

        /// <summary>
        /// Issues a new web-cabinet password by email to one subscriber and reports whether it was
        /// sent.
        /// </summary>
        private async Task<bool> GeneratePasswordAndSend(int Id, SqlConnection cn, string PersonalAreaHost, Mailer.Mailer Client)
        {
            var controller = Abonents.Instance(cn);
            var abonent = controller.Details(Id);
            if (abonent is not null && !string.IsNullOrWhiteSpace(abonent.EMail))
            {
                // Subscribers without a record or with a blank email are skipped and count as not
                // sent.
                var password = PasswordGenerator.Generate();
                var Fields = new Dictionary<string, object>
                {
                    { "password", Abonents.GetPasswordHashString(password) },
                    { "PasswordMVC", Abonents.GetPasswordHashStringMVC(password) }
                };

                // The HTML body holds the portal address as a link, the login email and the new
                // password in plain text.
                var built = $"<h2>{Resource.WebCabinet}</h2><p><strong>{Resource.Address}: </strong> <a href=\"{PersonalAreaHost}\">{PersonalAreaHost}</a></p>" +
                    $"<p><strong>{Resource.Login}: </strong> {abonent.EMail}</p>" +
                    $"<p><strong>{Resource.Password}: </strong> {password}</p>" +
                    $"<h3>{Resource.LoginAndChangePassword}</h3>";

                var res = await Client.SendAsync(abonent.EMail, Resource.WebCabinetAccess, built);

                // The new hashes are saved only after a successful send, so a failed send leaves
                // the old password working.
                if (res.IsSuccess)
                {
                    controller.SaveChanges(abonent.ID, Fields);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Moves extensions from subscriber A to subscriber B through the ab_mc_dns_transfer stored
        /// procedure, passing lists and comments unchanged.
        /// </summary>
        public bool DNsTransfer(string dnlist, string dnIDlist, string subscriberBID, int subscriberAID, DateTime transferDate, string commentA, string commentB)
        {
            var result = false;
            try
            {
                using (var myConnection = TariscopeSettings.Connection.GetConnection())
                {
                    // All values go in as parameters, and subscriberBID is passed as a string.
                    var myCommand = new SqlCommand("ab_mc_dns_transfer", myConnection)
                    {
                        CommandType = CommandType.StoredProcedure
                    };
                    myCommand.Parameters.Add(new SqlParameter("@SubscriberAID", subscriberAID));
                    myCommand.Parameters.Add(new SqlParameter("@SubscriberBID", subscriberBID));
                    myCommand.Parameters.Add(new SqlParameter("@dnIDlist", dnIDlist));
                    myCommand.Parameters.Add(new SqlParameter("@dnlist", dnlist));
                    myCommand.Parameters.Add(new SqlParameter("@TransferDate", transferDate));
                    myCommand.Parameters.Add(new SqlParameter("@commentA", commentA));
                    myCommand.Parameters.Add(new SqlParameter("@commentB", commentB));
                    myCommand.ExecuteNonQuery();
                }
                // True only when the procedure ran without an exception; errors are logged at Info
                // level.
                result = true;
            } 
            catch (Exception ex)
            {
                Logger.Info("An error occurred while tranferring DNs to another subscriber: {0}", ex.Message.ToString());
            }
            return result;
        }

        #endregion

        /// <summary>
        /// Rows for the export members; it must be set before any row or cell is requested.
        /// </summary>
        public List<Subscriber> ForExport { get; set; }
        public ExportTo Format { get; set; }

        /// <summary>
        /// Fixed at 19 to match ColumnHeaders and the GetCellText cases.
        /// </summary>
        public int ColumnsCount
        {
            get { return 19; }
        }

        public int RowsCount
        {
            // Zero when ForExport is not set, so an export of nothing has no rows.
            get { return ForExport?.Count ?? 0; }
        }

        /// <summary>
        /// Every cell is exported as text, matching GetCellText returning strings.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            return typeof(System.String);
        }

        /// <summary>
        /// Indexes ColumnHeaders directly, so column must lie in 0 to 18.
        /// </summary>
        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        /// <summary>
        /// For Excel, 800 is split evenly over visible columns with integer division: 4 visible
        /// give 200, 3 give 266; with none visible the division throws. Other formats use 250.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            return Format == ExportTo.Excel ? 800 / GetTableColumns().Count(x => x) : 250;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        /// <summary>
        /// Visibility comes from the inherited GetTableColumns indexed by the column number.
        /// </summary>
        public bool GetColumnVisible(int column)
        {
            return GetTableColumns()[column];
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
        /// Maps column index to the ForExport field in ColumnHeaders order; null strings become
        /// empty, and numbers and dates use ToString in the current culture.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                switch (column)
                {
                    case 0:
                        return ForExport[row].FullName?? "";
                    case 1:
                        return ForExport[row].FirstDN?? "";
                    case 2:
                        return ForExport[row].AbonentPlaneID.ToString();
                    case 3:
                        return ForExport[row].Description?? "";
                    case 4:
                        return ForExport[row].Information?? "";
                    case 5:
                        return ForExport[row].ConnectDate.ToString()?? "";
                    case 6:
                        return ForExport[row].DisconnectDate.ToString()?? "";
                    case 7:
                        return ForExport[row].AbonentType.ToString();
                    case 8:
                        return ForExport[row].PersonalCode?? "";
                    case 9:
                        return ForExport[row].TaxCode?? "";
                    case 10:
                        return ForExport[row].Credit.ToString();
                    case 11:
                        return ForExport[row].Debit.ToString();
                    case 12:
                        return ForExport[row].Code ?? "";
                    case 13:
                        return ForExport[row].ContractID ?? "";
                    case 14:
                        return ForExport[row].ContractDate.ToString() ?? "";
                    case 15:
                        return ForExport[row].RestrictStatus.ToString() ?? "";
                    case 16:
                        return ForExport[row].AccountId ?? "";
                    case 17:
                        return ForExport[row].ID.ToString();
                    case 18:
                        return ForExport[row].DepartmentName ?? "";
                    default:
                        return string.Empty;
                }
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 is the header row and gets the head style; every other row gets the regular
        /// style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if(row == -1)
                return Style.Value.GetHeadStyle();
            else
                return Style.Value.GetRegularStyle();
        }
    }
}
