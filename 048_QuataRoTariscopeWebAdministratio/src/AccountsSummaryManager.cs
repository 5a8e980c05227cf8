/*
 * Keeps a subscriber account ledger and builds summary rows for it. Payments, one-off service
 * charges, monthly charging, recharging, clearing and invoice deletion all write through the DAL
 * Accounts object. Every write is refused for months before a lock date, which is stored as a
 * database property. Read methods build AccountSummaryAbonentModel rows from the Abonents table or
 * the ab_mc_abonents source, limited by a department scope that includes all descendant
 * departments. The same instance also serves as an export table: the caller fills ForExport and
 * sets Format, then the exporter pulls types, text and styles by row and column index. Bulk month
 * operations run on a background task and raise AbonentProcessed with progress counts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Export;
using Microsoft.AspNetCore.Http;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Columns, ReadCookie and GetTableColumns are not defined in this class. They come from the
    /// cookie-backed base, which is constructed with the name "AccountsSummary".
    /// </summary>
    public class AccountsSummaryManager : CookieBase<AccountSummaryAbonentModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Raised from the background task started by the bulk month operations, so handlers run on
        /// that task's thread. The first argument is the number of subscribers done and the second
        /// is the total. The admin path of ChargeMonth has no per-subscriber loop, so it reports 0
        /// of 1 and then 1 of 1.
        /// </summary>
        public event AccountsSummarEventHandler AbonentProcessed;

        /// <summary>
        /// Must be assigned before the exporter reads RowsCount, GetCellText or GetCellStyle,
        /// because all of them index into this list directly.
        /// </summary>
        public List<AccountSummaryAbonentModel> ForExport { get; set; }

        /// <summary>
        /// Lazy, so the style wrapper is built only when the first style is requested.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// Read only by GetSearchQueryActivePart, which means it affects both paged GetAbonents
        /// overloads and the search count. GetAllAbonents and GetAbonent ignore it.
        /// </summary>
        public bool LoadActiveOnly { get; set; } = false;

        /// <summary>
        /// Index positions here must match the switch cases in GetCellText and GetCellType and the
        /// key order in InitColumns. Column 7 is Balance and column 13 is Account ID in all three.
        /// </summary>
        public string[] ColumnHeaders =
        {
            "Full name", "Number/IP", "Plane", "Numbers count", "ID", "Description", "Contract ID", "Balance", "Info", "All numbers", "Contract date", "Connection date", "Dicsonnect date", "Account ID", "Number description"
        };

        /// <summary>
        /// Only GetColumnWidth looks at this value, and it tells PDF apart from every other format.
        /// </summary>
        public ExportTo Format { get; set; }

        /// <summary>
        /// Fixed at 15, which equals the number of ColumnHeaders entries and of the Columns keys
        /// set in InitColumns.
        /// </summary>
        public int ColumnsCount => 15;

        public int RowsCount => ForExport.Count;

        public AccountsSummaryManager() : base("AccountsSummary") { }

        /// <summary>
        /// The rows come ordered from the database queries, so the list is kept as it is.
        /// </summary>
        public override List<AccountSummaryAbonentModel> Sort(List<AccountSummaryAbonentModel> list) => list;


        public override void InitColumns()
        {
            // Fifteen keys in the same order as ColumnHeaders. Only the full name, number, balance
            // and account ID columns (indices 0, 1, 7 and 13) are visible by default.
            this.Columns = new Dictionary<string, bool> { { "subs", true }, { "num", true }, { "rate", false }, { "nums", false }, { "id", false }, { "desc", false }, { "contr", false }, { "bal", true }, { "inf", false }, { "allnum", false }, { "ctrdt", false }, { "dton", false }, { "dtoff", false }, { "accid", true }, { "numdesc", false } };
        }

        /// <summary>
        /// Adds a payment entry unless its own date falls in a locked month. Note that the DAL call
        /// takes the date before the cost, so the argument order differs from this method's
        /// signature.
        /// </summary>
        public void AddPayment(int ID, decimal cost, DateTime dt, int type, string description, string bank)
        {
            if (IsLockedPeriod(dt.Year, dt.Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                // A null description or bank is stored as an empty string.
                Accounts.Instance(cn).AddPayment(ID, dt, cost, description ?? "", bank ?? "", type);
                // A non-blank bank name is also added to the "Bank" lookup list, so it can be
                // picked again later.
                if (!string.IsNullOrWhiteSpace(bank))
                    new Dictionary(cn).Add("Bank", bank);
            }
        }

        /// <summary>
        /// Editing a payment is done as a delete followed by a fresh AddPayment. The new entry
        /// keeps the original RecDate rather than taking a new date. If ID matches no entry,
        /// nothing happens.
        /// </summary>
        public void EditPayment(int Abonent, int ID, decimal cost, int type, string description, string bank)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts accounts = Accounts.Instance(cn);
                AccountItem item = accounts.ItemDetails(ID);
                if (item != null)
                {
                    DateTime dt = item.RecDate;
                    // The lock is checked against the stored entry's date, not against any date
                    // from the caller. AddPayment checks the same date again.
                    if (IsLockedPeriod(dt.Year, dt.Month)) return;
                    // The delete happens on this connection before AddPayment opens its own. If
                    // AddPayment then fails, the original entry is already gone.
                    accounts.Delete(ID);
                    AddPayment(Abonent, cost, dt, type, description, bank);
                }
            }
        }

        /// <summary>
        /// ID is the subscriber that receives a one-off charge of a manual service on date dt.
        /// </summary>
        public void AddCustomService(int ID, int ServiceID, int dn, decimal cost, int count, DateTime dt, string description)
        {
            if (IsLockedPeriod(dt.Year, dt.Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var accounts = Accounts.Instance(cn);
                // A count of zero or less is charged as 1. A dn of -1 means the charge is tied to
                // no number and is passed as null.
                accounts.AddCustomService(ID, dt, ServiceID, cost, count <= 0 ? 1 : count, description, dn != -1 ? (int?)dn : null);
            }
        }

        /// <summary>
        /// Only services with period Manual are offered here, since periodic services are charged by
        /// ChargeMonth and WriteServices instead.
        /// </summary>
        public List<CustomerServiceModel> GetCustomServices()
        {
            CustomerServicesManager csm = new CustomerServicesManager();

            csm.LoadCustomerServices();

            return csm.Services.Where(item => item.Period == CustomerServicesPeriod.Manual).ToList();
        }

        public Dictionary<int,string> GetAbonentsDNs(int ID)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                // Maps each number's ID to its fc text. ToDictionary throws if the same ID appears
                // twice.
                return DNs.Instance(cn).Load(ID).Select(item => new { Key = item.ID, Val = item.fc }).ToDictionary(x => x.Key, x => x.Val);
            }
        }

        /// <summary>
        /// Charges the periodic services for a month on a background task. The task returns false
        /// when the month is locked and true once every subscriber is written. Exceptions surface
        /// as a faulted task.
        /// </summary>
        public Task<bool> ChargeMonth(int Year, int Month, int Node, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            return Task.Factory.StartNew<bool>(() => 
           {
               if (IsLockedPeriod(Year, Month)) return false;
               using (var cn = TariscopeSettings.Connection.GetConnection())
               {
                   DateTime month = new DateTime(Year, Month, 1);
                   Accounts accounts = Accounts.Instance(cn);

                   // For admins a single WriteAllServices call covers the whole node. Otherwise
                   // each subscriber in the flagged departments and their descendants is charged
                   // one by one, and Node is not used on that path.
                   if (IsAdmin)
                   {
                       AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(0, 1));

                       accounts.WriteAllServices(Node, month);

                       AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(1, 1));
                   }
                   else
                   {
                       var abs = GetAllAbonents(false, Departments);
                       int len = abs.Count;
                       int l = 0;
                       foreach (var item in abs)
                       {
                           accounts.WriteServices(item.ID, month);
                           AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(++l, len));
                       }
                   }
                   return true;
               }
           });
        }

        /// <summary>
        /// For each subscriber in scope, the month is cleared, periodic services are optionally
        /// written again, and then every call of that month is re-tariffed. The order matters:
        /// clearing first stops old charges from staying next to the new ones.
        /// </summary>
        public Task<bool> RechargeMonth(int Year, int Month, int Node, bool ChargePeriodic, bool IsAdmin, Dictionary<int,bool> Departments)
        {
            return Task.Factory.StartNew<bool>(() =>
           {
               if (IsLockedPeriod(Year, Month)) return false;
               using (var cn = TariscopeSettings.Connection.GetConnection())
               {
                   Accounts accounts = Accounts.Instance(cn);
                   DateTime month = new DateTime(Year, Month, 1);
                   // The call range is half-open, from the first of the month up to the first of
                   // the next month. For Month 12, AddMonths rolls over to the first of January of
                   // the next year.
                   DateTime month1 = month.AddMonths(1);
                   List<QuataRo.Tariscope.DAL.Abonent> abonents_cl;

                   if (IsAdmin)
                   {
                       // Admins process every subscriber on the node. Non-admins get only the IDs
                       // of subscribers in their allowed departments, whatever node those
                       // subscribers are on, while Node is still passed to ClearMonth.
                       using (var read = MSSQL.NewQuery(cn, $"select * from Abonents where NodeID={ Node }").ExecuteReader())
                       {
                           abonents_cl = MSSQL.GetList<Abonent>(read);
                       }
                   }
                   else
                   {
                       abonents_cl = (from item in GetAllAbonents(false, Departments)
                                      select new Abonent() { ID = item.ID })
                                      .ToList();
                   }

                   int len = abonents_cl.Count;
                   int l = 0;

                   foreach (var item in abonents_cl)
                   {
                       accounts.ClearMonth(Node, item.ID, month);

                       if (ChargePeriodic) accounts.WriteServices(item.ID, month);
                       // Selects the IDs of calls that fall in the month, went through a PBX of
                       // this node, and have the subscriber as caller or callee.
                       var cmd = new Microsoft.Data.SqlClient.SqlCommand("SELECT ID FROM dbo.viCalls WHERE ID>0 AND (CallDateTime>='" + month.ToString("yyyyMMdd") + "' AND CallDateTime<'" + month1.ToString("yyyyMMdd") + "')" +
                                                                         $" AND PbxId IN (SELECT ID FROM dbo.PBXs WHERE NodeID={ Node }) AND (FromAbonentID={ item.ID } OR ToAbonentID={ item.ID })"
                                                                         , cn);
                       // A CommandTimeout of 0 lets the query run with no time limit. This matters
                       // on large call tables.
                       cmd.CommandTimeout = 0;
                       // All IDs are collected before any tariffing. The reader is closed first,
                       // so TariffByID can issue its own commands on the same connection.
                       var list = new List<long>();
                       using (var reader = cmd.ExecuteReader())
                       {
                           while (reader.Read()) list.Add((long)reader[0]);
                       }

                       var cs = CallItems.Instance(cn);

                       foreach (long l1 in list)
                           cs.TariffByID(l1);

                       // Progress is reported after each subscriber is fully done, counting up
                       // from 1 to len.
                       AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(++l, len));
                   }
               }
               return true;
           });
        }

        /// <summary>
        /// Uses the same scope rules as RechargeMonth, but only clears each subscriber's month.
        /// Nothing is charged or re-tariffed.
        /// </summary>
        public Task<bool> ClearMonth(int Year, int Month, int Node, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            return Task.Factory.StartNew<bool>(() => 
            {
                if (IsLockedPeriod(Year, Month)) return false;
                using (var cn = TariscopeSettings.Connection.GetConnection())
                {
                    Accounts accounts = Accounts.Instance(cn);
                    DateTime month = new DateTime(Year, Month, 1);
                    DateTime month1 = month.AddMonths(1);
                    List<QuataRo.Tariscope.DAL.Abonent> abonents_cl;

                    if (IsAdmin)
                    {
                        using (var read = MSSQL.NewQuery(cn, $"select * from Abonents where NodeID={ Node }").ExecuteReader())
                        {
                            abonents_cl = MSSQL.GetList<Abonent>(read);
                        }
                    }
                    else
                    {
                        abonents_cl = (from item in GetAllAbonents(false, Departments)
                                       select new Abonent() { ID = item.ID })
                                      .ToList();
                    }

                    int len = abonents_cl.Count;
                    int l = 0;

                    foreach (var item in abonents_cl)
                    {
                        accounts.ClearMonth(Node, item.ID, month);

                        AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(++l, len));
                    }
                }
                return true;
            });
        }

        /// <summary>
        /// Removes the invoices of the given year and month for every subscriber in scope. Progress
        /// is reported per subscriber.
        /// </summary>
        public Task<bool> ClearInvoicesForAll(int Year, int Month, int Node, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            return Task.Factory.StartNew<bool>(() =>
            {
                if (IsLockedPeriod(Year, Month)) return false;
                using (var cn = TariscopeSettings.Connection.GetConnection())
                {
                    Accounts accounts = Accounts.Instance(cn);

                    List<QuataRo.Tariscope.DAL.Abonent> abonents_cl;

                    if (IsAdmin)
                    {
                        using (var read = MSSQL.NewQuery(cn, $"select * from Abonents where NodeID={ Node }").ExecuteReader())
                        {
                            abonents_cl = MSSQL.GetList<Abonent>(read);
                        }
                    }
                    else
                    {
                        abonents_cl = (from item in GetAllAbonents(false, Departments)
                                       select new Abonent() { ID = item.ID })
                                      .ToList();
                    }

                    int len = abonents_cl.Count;
                    int l = 0;
                    foreach (var item in abonents_cl)
                    {
                        accounts.CleanInvoices(item.ID, Year, Month);
                        AbonentProcessed?.Invoke(this, new AccountsSummaryEventArg(++l, len));
                    }
                }
                return true;
            });
        }

        /// <summary>
        /// Writes the periodic services for one subscriber for the month that starts on the first
        /// of Year/Month.
        /// </summary>
        public void ChargePeriodicServices(int ID, int Year, int Month)
        {
            if (IsLockedPeriod(Year, Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                DateTime dt = new DateTime(Year, Month, 1);
                Accounts accounts = Accounts.Instance(cn);
                accounts.WriteServices(ID, dt);
            }
        }

        /// <summary>
        /// Single-subscriber recharge. Setting CheckPeriod to false skips the lock check, so locked
        /// months can be recharged. Unlike the bulk version, services are always written, and only
        /// after the calls are re-tariffed.
        /// </summary>
        public void RechargeMonth(int ID, int Year, int Month, bool CheckPeriod=true)
        {
            if (CheckPeriod && IsLockedPeriod(Year, Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                DateTime month = new DateTime(Year, Month, 1);
                DateTime month1 = month.AddMonths(1);
                // The node comes from the subscriber's own record. It limits both the clear and
                // the PBX filter.
                var node = Abonents.Instance(cn).Details(ID).NodeID;
                // The query text is built before ClearMonth runs but executed only after it.
                var sql = "SELECT ID FROM dbo.viCalls WHERE ID>0 AND (CallDateTime>='" + month.ToString("yyyyMMdd") + "' AND CallDateTime<'" + month1.ToString("yyyyMMdd") + "')" +
                          $" AND PbxId IN (SELECT ID FROM dbo.PBXs WHERE NodeID={ node }) AND (FromAbonentID={ ID } OR ToAbonentID={ ID })";
                Accounts accounts = Accounts.Instance(cn);

                accounts.ClearMonth(node, ID, month);

                var cmd = new Microsoft.Data.SqlClient.SqlCommand(sql, cn);
                cmd.CommandTimeout = 0;
                var list = new List<long>();
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read()) list.Add((long)reader[0]);
                }

                var cs = CallItems.Instance(cn);

                foreach (long l in list)
                    cs.TariffByID(l);
                accounts.WriteServices(ID, month);
            }
        }

        /// <summary>
        /// Clears one subscriber's month. If All is false, the month's calls are then re-tariffed,
        /// so call charges come back while periodic services stay removed. If All is true,
        /// everything is left cleared.
        /// </summary>
        public void ClearMonthForAbonent(int ID, int Year, int Month, bool All)
        {
            if (IsLockedPeriod(Year, Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                DateTime month = new DateTime(Year, Month, 1);
                DateTime month1 = month.AddMonths(1);
                var node = Abonents.Instance(cn).Details(ID).NodeID;

                Accounts.Instance(cn).ClearMonth(node, ID, month);
                if (!All)
                {
                    var cmd = new Microsoft.Data.SqlClient.SqlCommand("SELECT ID FROM dbo.viCalls WHERE ID>0 AND (CallDateTime>='" + month.ToString("yyyyMMdd") + "' AND CallDateTime<'" + month1.ToString("yyyyMMdd") + "')" +
                                                                      $" AND PbxId IN (SELECT ID FROM dbo.PBXs WHERE NodeID={ node }) AND (FromAbonentID={ ID } OR ToAbonentID={ ID })"
                                                                      , cn);
                    cmd.CommandTimeout = 0;
                    var list = new List<long>();
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read()) list.Add((long)reader[0]);
                    }

                    var cs = CallItems.Instance(cn);

                    foreach (long l in list)
                        cs.TariffByID(l);
                }
            }
        }

        /// <summary>
        /// Removes all invoices of the given month for the subscriber ID, unless that month is
        /// locked.
        /// </summary>
        public void ClearInvoiceForMonth(int ID, int Year, int Month)
        {
            if (IsLockedPeriod(Year, Month)) return;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts.Instance(cn).CleanInvoices(ID, Year, Month);
            }
        }

        /// <summary>
        /// Year and Month are used only for the lock check. The deletion itself goes by ID alone.
        /// </summary>
        public void DeleteInvoice(int ID, int Year, int Month)
        {
            if (IsLockedPeriod(Year, Month)) return;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts.Instance(cn).CleanInvoice(ID);
            }
        }

        /// <summary>
        /// Same as ClearInvoiceForMonth, but AHID is passed through to the DAL as an extra filter.
        /// </summary>
        public void DeleteInvoices(int ID, int Year, int Month, int AHID)
        {
            if (IsLockedPeriod(Year, Month)) return;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts.Instance(cn).CleanInvoices(ID, Year, Month, AHID);
            }
        }

        /// <summary>
        /// The lock is checked against the caller's Year and Month, not against the stored entry's
        /// date, which EditPayment does use.
        /// </summary>
        public void DeleteCharge(int ID, int Year, int Month)
        {
            if (IsLockedPeriod(Year, Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts.Instance(cn).Delete(ID);
            }
        }

        /// <summary>
        /// Changes an existing entry in place, so its ID and date stay the same. A missing entry is
        /// silently ignored.
        /// </summary>
        public void EditCharge(int ID, int Year, int Month, decimal Cost, string Description)
        {
            if (IsLockedPeriod(Year, Month)) return;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Accounts accounts = Accounts.Instance(cn);
                AccountItem item = accounts.ItemDetails(ID);
                if (item != null)
                {
                    item.Charge = Cost;
                    item.Description = Description;
                    accounts.Save(item);
                }
            }
        }

        /// <summary>
        /// Strict comparison, so the lock date itself is open. With a lock date on the first of
        /// February, the 31st of January is locked and the 1st of February is not.
        /// </summary>
        public bool IsLockedPeriod(DateTime dt)
        {
            return dt < GetLockDate();
        }

        /// <summary>
        /// Compares the first day of the month. With the same lock date, January is locked and
        /// February is open. The lock date is read from the database on every call.
        /// </summary>
        public bool IsLockedPeriod(int Year, int Month)
        {
            return new DateTime(Year, Month, 1) < GetLockDate();
        }

        /// <summary>
        /// Closes the month that contains dt by storing the first day of the following month.
        /// The stored date only ever moves forward; an earlier month passed here never reopens
        /// anything. For example, dt of 15 Jan stores 1 Feb, so every date before 1 Feb is
        /// locked.
        /// </summary>
        public void LockMonth(DateTime dt)
        {
            var to = GetLockDate();
            dt = new DateTime(dt.Year, dt.Month, 1).AddMonths(1);
            if (to < dt)
            {
                using (var cn = TariscopeSettings.Connection.GetConnection())
                {
                    // Stored as yyyyMMdd text, which must match the format GetLockDate parses.
                    QuataRo.Tariscope.DAL.Properties.SetProperty(cn, "LOCKACCOUNTSBEFORE", dt.ToString("yyyyMMdd"), "LOCKACCOUNTSBEFOR");
                }
            }
        }

        /// <summary>
        /// Sets a fixed early date, which opens every later month. Unlike LockMonth, this moves the
        /// lock backwards without any check.
        /// </summary>
        public void UnLockMonth()
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                QuataRo.Tariscope.DAL.Properties.SetProperty(cn, "LOCKACCOUNTSBEFORE", new DateTime(1900, 1, 1).ToString("yyyyMMdd"), "LOCKACCOUNTSBEFOR");
            }
        }

        /// <summary>
        /// Any failure, such as a missing property, unparsable text or a connection error, returns
        /// DateTime.MinValue. In that case IsLockedPeriod treats nothing as locked.
        /// </summary>
        public DateTime GetLockDate()
        {
            try
            {
                using (var cn = TariscopeSettings.Connection.GetConnection())
                {
                    return DateTime.ParseExact(QuataRo.Tariscope.DAL.Properties.GetProperty(cn, "LOCKACCOUNTSBEFORE"), "yyyyMMdd", null);
                }
            }
            catch
            {
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Returns the month's summary lines from the DAL for the month starting on the first of
        /// Year/Month. The third argument is always true here.
        /// </summary>
        public List<QuataRo.Tariscope.DAL.AccountSummaryItem> SummaryCharges(int ID, int Year, int Month)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                return Accounts.Instance(cn).MonthState(ID, new DateTime(Year, Month, 1), true);
            }
        }

        /// <summary>
        /// Lists the individual ledger entries of the subscriber's month, starting from its first
        /// day.
        /// </summary>
        public List<QuataRo.Tariscope.DAL.AccountItem> MonthDetails(int ID, int Year, int Month)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                return Accounts.Instance(cn).MonthList(ID, new DateTime(Year, Month, 1));
            }
        }

        /// <summary>
        /// Returns the DAL's per-month call totals for the subscriber.
        /// </summary>
        public List<QuataRo.Tariscope.DAL.CallsSummaryItem> CallsTraficUsed(int ID, int Year, int Month)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                return Accounts.Instance(cn).MonthCalls(ID, new DateTime(Year, Month, 1));
            }
        }

        /// <summary>
        /// Maps the DAL summary for the month into the view model, or returns null when the DAL has
        /// none. The predicted charge is read over a second connection while this one is still
        /// open.
        /// </summary>
        public AccountSummaryModel GetAccountSummary(int Id, int Year, int Month)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var creds = Accounts.Instance(cn).GetAccountSummary(Id, new DateTime(Year, Month, 1));
                if (creds != null)
                    return new AccountSummaryModel()
                    {
                        StartDebt = creds.Debt,
                        EndDebt = creds.EndDebt,
                        MonthCharges = creds.MonthCharge,
                        MonthPayments = creds.Payment,
                        PredictedCharges = GetAbonentPredictedCharge(Year, Month, Id)
                    };
            }
            return null;
        }

        /// <summary>
        /// Admins see root departments of every node. Others see only nodes flagged true in Nodes,
        /// and a node missing from Nodes is excluded. Roots always get ParentID 0.
        /// </summary>
        public List<AccountSummaryDepartmentModel> GetRootDepartments(bool IsAdmin, Dictionary<int, bool> Nodes)
        {
            var list = new List<AccountSummaryDepartmentModel>();

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var deps = Departments.Instance(cn);
                foreach (var node in QuataRo.Tariscope.DAL.Nodes.Instance(cn).Load())
                    if (IsAdmin || (Nodes.ContainsKey(node.ID) && Nodes[node.ID]))
                        foreach (var dep in deps.Load(node.ID, true))
                            list.Add(new AccountSummaryDepartmentModel() { ID = dep.ID, ParentID = 0, Name = dep.Name });
            }

            return list;
        }

        /// <summary>
        /// Loads the departments returned for the department ID, keeping their real ParentID values
        /// so the caller can build the tree.
        /// </summary>
        public List<AccountSummaryDepartmentModel> GetDepartments(int ID)
        {
            var list = new List<AccountSummaryDepartmentModel>();

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var deps = Departments.Instance(cn);
                foreach (var dep in deps.Load(deps.Details(ID)))
                    list.Add(new AccountSummaryDepartmentModel() { ID = dep.ID, ParentID = dep.ParentID, Name = dep.Name });
            }

            return list;
        }

        /// <summary>
        /// Returns one page of subscribers in department ID. For example, Skip 40 and Load 20 gives
        /// the 41st to 60th rows by ID. The reader stays open for the whole loop, so the number,
        /// balance and plan lookups use subscn, and GetDNs uses a third connection.
        /// </summary>
        public List<AccountSummaryAbonentModel> GetAbonents(int ID, int Skip, int Load, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            var list = new List<AccountSummaryAbonentModel>();
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (var subscn = TariscopeSettings.Connection.GetConnection())
                {
                    using (var accsubscn = TariscopeSettings.Connection.GetConnection())
                    {
                        // The department and active fragments are each empty or end in "AND", so
                        // they chain directly in front of the DepartmentID condition.
                        using (var reader = MSSQL.NewQuery(cn, $"select * from Abonents where {GetDepartmentQueryString(IsAdmin, Departments)} {GetSearchQueryActivePart()} DepartmentID={ID} ORDER BY ID OFFSET { Skip } ROWS FETCH NEXT { Load } ROWS ONLY").ExecuteReader())
                        {
                            var dns = DNs.Instance(subscn);
                            var accounts = new Accounts(subscn);
                            var planes = Planes.Instance(subscn);

                            foreach (var subs in MSSQL.GetList<Abonent>(reader))
                            {
                                // The first number flagged IsPrimary gives NumberIP and
                                // DNDesciption. If none is flagged, both are empty strings.
                                var alldns = dns.Load(subs);
                                var dn = alldns.FirstOrDefault(x => x.IsPrimary);
                                // When FullName is blank, the name parts are joined with spaces.
                                // string.Join turns a null part into an empty string, so a missing
                                // middle name gives "Ann  Lee" with two spaces. Balance is the
                                // negated current EndDebt, so a debt of 150 shows as -150.
                                list.Add(new AccountSummaryAbonentModel()
                                {
                                    ID = subs.ID,
                                    DepartmentID = ID,
                                    Name = string.IsNullOrWhiteSpace(subs.FullName) ? string.Join(" ", subs.FirstName, subs.SecondName, subs.LastName) : subs.FullName,
                                    Contract = subs.ContractID,
                                    Description = subs.Description,
                                    AllDNs = subs.GetDNs(accsubscn),
                                    AccountID = subs.GetAccountId,
                                    Balance = -accounts.GetAccountSummary(subs.ID, DateTime.Now).EndDebt,
                                    PlaneID = subs.AbonentPlaneID,
                                    Information = subs.Information,
                                    DateOn = subs.ConnectDate,
                                    DateOff = subs.DisconnectDate,
                                    ContractDate = subs.ContractDate,
                                    DNsCount = alldns.Count,
                                    NumberIP =  dn != null ? dn.fc : "",
                                    DNDesciption = dn != null ? dn.Description : "",
                                    PlaneName = planes.Details(subs.AbonentPlaneID).Name
                                });
                                --Load;
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Same node filter as GetRootDepartments, but it returns ID-to-name pairs.
        /// </summary>
        public Dictionary<int, string> GetNodes(bool IsAdmin, Dictionary<int, bool> ANodes)
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var node in DAL.Nodes.Instance(cn).Load())
                    if (IsAdmin || (ANodes.ContainsKey(node.ID) && ANodes[node.ID]))
                        list.Add(node.ID, node.Name);
            }

            return list;
        }

        /// <summary>
        /// Returns every subscriber in scope with no paging and no active filter. The trailing "ID
        /// &lt;&gt; -1" ends the AND chain, so the admin query reads "where  ID &lt;&gt; -1". The
        /// ChargeMonth, RechargeMonth, ClearMonth and ClearInvoicesForAll tasks all call it with
        /// IsAdmin false, so the department flags always apply there.
        /// </summary>
        public List<AccountSummaryAbonentModel> GetAllAbonents(bool IsAdmin, Dictionary<int,bool> Departments)
        {
            var list = new List<AccountSummaryAbonentModel>();

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (var subscn = TariscopeSettings.Connection.GetConnection())
                {
                    using (var reader = MSSQL.NewQuery(cn, "select * from Abonents where " + GetDepartmentQueryString(IsAdmin, Departments) + " ID <> -1").ExecuteReader())
                    {
                        var dns = DNs.Instance(subscn);
                        var accounts = new Accounts(subscn);
                        var planes = Planes.Instance(subscn);

                        foreach (var subs in MSSQL.GetList<Abonent>(reader))
                        {
                            var alldns = dns.Load(subs);
                            var dn = alldns.FirstOrDefault(x => x.IsPrimary);
                            list.Add(new AccountSummaryAbonentModel()
                            {
                                ID = subs.ID,
                                DepartmentID = subs.DepartmentID,
                                Name = string.IsNullOrWhiteSpace(subs.FullName) ? string.Join(" ", subs.FirstName, subs.SecondName, subs.LastName) : subs.FullName,
                                Contract = subs.ContractID,
                                Description = subs.Description,
                                AllDNs = subs.GetDNs(subscn),
                                AccountID = subs.GetAccountId,
                                Balance = -accounts.GetAccountSummary(subs.ID, DateTime.Now).EndDebt,
                                PlaneID = subs.AbonentPlaneID,
                                Information = subs.Information,
                                DateOn = subs.ConnectDate,
                                DateOff = subs.DisconnectDate,
                                ContractDate = subs.ContractDate,
                                DNsCount = alldns.Count,
                                NumberIP = dn != null ? dn.fc : "",
                                DNDesciption = dn != null ? dn.Description : "",
                                PlaneName = planes.Details(subs.AbonentPlaneID).Name
                            });
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Counts matches for the same filter as the search overload of GetAbonents, so a pager can
        /// size itself. The text is wrapped in % so it matches anywhere in a value.
        /// </summary>
        public int GetAbonentsSearchCount(string search, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            int result;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var query = MSSQL.NewQuery(cn, "select count(ID) from ab_mc_abonents where " + GetDepartmentQueryString(IsAdmin, Departments) + " " + GetSearchQueryActivePart() + " (" + GetSearchQueryPart() + ")");
                query.Parameters.AddWithValue("@search", "%" + search + "%");
                result = (int)query.ExecuteScalar();
            }
            return result;
        }

        public List<AccountSummaryAbonentModel> GetAbonents(string Search, int Skip, int Load, bool IsAdmin, Dictionary<int, bool> Departments)
        {
            var list = new List<AccountSummaryAbonentModel>();
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (var subscn = TariscopeSettings.Connection.GetConnection())
                {
                    using (var accsubscn = TariscopeSettings.Connection.GetConnection())
                    {
                        var query = MSSQL.NewQuery(cn, $"select * from ab_mc_abonents where {GetDepartmentQueryString(IsAdmin, Departments)} {GetSearchQueryActivePart()} ({GetSearchQueryPart()}) ORDER BY ID OFFSET { Skip } ROWS FETCH NEXT { Load } ROWS ONLY");
                        query.Parameters.AddWithValue("@search", "%" + Search + "%");
                        using (var reader = query.ExecuteReader())
                        {
                            var dns = DNs.Instance(subscn);
                            var accounts = new Accounts(subscn);
                            var planes = Planes.Instance(subscn);

                            foreach (var subs in MSSQL.GetList<Abonent>(reader))
                            {
                                var alldns = dns.Load(subs);
                                var dn = alldns.FirstOrDefault(x => x.IsPrimary);
                                list.Add(new AccountSummaryAbonentModel()
                                {
                                    ID = subs.ID,
                                    DepartmentID = subs.DepartmentID,
                                    Name = string.IsNullOrWhiteSpace(subs.FullName) ? string.Join(" ", subs.FirstName, subs.SecondName, subs.LastName) : subs.FullName,
                                    Contract = subs.ContractID,
                                    Description = subs.Description,
                                    AllDNs = subs.GetDNs(accsubscn),
                                    AccountID = subs.GetAccountId,
                                    Balance = -accounts.GetAccountSummary(subs.ID, DateTime.Now).EndDebt,
                                    PlaneID = subs.AbonentPlaneID,
                                    Information = subs.Information,
                                    DateOn = subs.ConnectDate,
                                    DateOff = subs.DisconnectDate,
                                    ContractDate = subs.ContractDate,
                                    DNsCount = alldns.Count,
                                    NumberIP = dn != null ? dn.fc : "",
                                    DNDesciption = dn != null ? dn.Description : "",
                                    PlaneName = planes.Details(subs.AbonentPlaneID).Name
                                });
                                --Load;
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// IDs is parsed by ProviderRatesManager.StringToList. Each balance is the negated current
        /// EndDebt. A repeated ID makes Dictionary.Add throw.
        /// </summary>
        public Dictionary<int, decimal> GetBalances(string IDs)
        {
            Dictionary<int, decimal> values = new Dictionary<int, decimal>();

            var ids = ProviderRatesManager.StringToList(IDs);
            using (var subscn = TariscopeSettings.Connection.GetConnection())
            {
                var accounts = new Accounts(subscn);
                foreach (var item in ids)
                {
                    values.Add(item, -accounts.GetAccountSummary(item, DateTime.Now).EndDebt);
                }
            }

            return values;
        }

        public void LoadActiveOnlyParam(HttpRequest Request, HttpResponse Response)
        {
            // "True" is passed as the fallback text, so the default is to load active subscribers
            // only.
            LoadActiveOnly = Convert.ToBoolean(ReadCookie(Request, Response, "LoadActiveOnly", true.ToString()));
        }

        /// <summary>
        /// Builds one row the same way as the list methods, but a single connection is enough here
        /// because no reader stays open. Returns null when the subscriber is not found.
        /// </summary>
        public AccountSummaryAbonentModel GetAbonent(int id)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var subs = Abonents.Instance(cn).Details(id);
                if (subs != null)
                {
                    var dns = QuataRo.Tariscope.DAL.DNs.Instance(cn).Load(subs);
                    var dn = dns.FirstOrDefault(x => x.IsPrimary);
                    return new AccountSummaryAbonentModel()
                    {
                        ID = subs.ID,
                        DepartmentID = subs.DepartmentID,
                        Name = string.IsNullOrWhiteSpace(subs.FullName) ? string.Join(" ", subs.FirstName, subs.SecondName, subs.LastName) : subs.FullName,
                        Contract = subs.ContractID,
                        Description = subs.Description,
                        AllDNs = subs.GetDNs(cn),
                        AccountID = subs.GetAccountId,
                        Balance = -new Accounts(cn).GetAccountSummary(subs.ID, DateTime.Now).EndDebt,
                        PlaneID = subs.AbonentPlaneID,
                        Information = subs.Information,
                        DateOn = subs.ConnectDate,
                        DateOff = subs.DisconnectDate,
                        ContractDate = subs.ContractDate,
                        DNsCount = dns.Count,
                        NumberIP = dn != null ? dn.fc : "",
                        DNDesciption = dn != null ? dn.Description : "",
                        PlaneName = Planes.Instance(cn).Details(subs.AbonentPlaneID).Name
                    };
                }
            }
            return null; 
        }

        /// <summary>
        /// Builds a WHERE prefix that allows the flagged departments and all their descendants. For
        /// example, flags {3:true, 5:false}, with 3 having children 7 and 8, give "DepartmentID IN
        /// (3,7,8) AND". With nothing flagged, the prefix is "DepartmentID = -1 AND". Admins get an
        /// empty string.
        /// </summary>
        public static string GetDepartmentQueryString(bool IsAdmin, Dictionary<int, bool> Departments, string AND = "AND")
        {
            if (IsAdmin)
            {
                return "";
            }
            var list = new List<int>();
            foreach (var item in Departments)
            {
                if (item.Value)
                {
                    list.Add(item.Key);
                    // If a parent and its child are both flagged, the child's IDs appear twice,
                    // which IN accepts.
                    list.AddRange(GetDepartmentChildren(item.Key));
                }
            }

            if (list.Count > 0)
                return $"DepartmentID IN ({ string.Join(",", list) }) {AND}";

            return $"DepartmentID = -1 {AND}";
        }

        public decimal GetAbonentPredictedCharge(int Year, int Month, int AbonentId) 
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                // TOP 1 is used without ORDER BY. ExecuteScalar returns null when there is no row,
                // and that becomes 0.
                var b = MSSQL.NewQuery(cn, $"select top 1 Charge from PredictedMonthlyCharge where Year = {Year} and Month = {Month} and AbonentId = {AbonentId}").ExecuteScalar();
                return b == null ? 0 : (decimal)b;
            }        
        }

        private string GetSearchQueryPart()
        {
            // All six conditions share the single @search parameter that the callers add.
            return "ID LIKE @search OR AccountId LIKE @search OR FullName LIKE @search OR FirstDN LIKE @search OR EMail like @search OR ContractID like @search";
        }

        private string GetSearchQueryActivePart()
        {
            // Keeps only rows whose DisconnectDate is later than the current time. Rows with a
            // NULL DisconnectDate fail an SQL comparison and are dropped too.
            if (LoadActiveOnly) { return $"DisconnectDate > '{DateTime.Now.ToString("yyyyMMdd HH:mm:ss")}' AND"; }     
            return "";
        }

        /// <summary>
        /// The same department set as GetDepartmentQueryString, but returned as a list instead of
        /// SQL text.
        /// </summary>
        public static List<int> GetAllAllowedDepartments(Dictionary<int,bool> depts)
        {
            var list = new List<int>();
            foreach (var item in depts)
            {
                if (item.Value)
                {
                    list.Add(item.Key);
                    list.AddRange(GetDepartmentChildren(item.Key));
                }
            }

            return list;
        }

        /// <summary>
        /// Recursively collects all descendants. Direct children come first, then each child's
        /// subtree in turn. For example, if 3 has children 7 and 8 and 7 has child 9, the result is
        /// [7, 8, 9]. An unknown ID gives an empty list.
        /// </summary>
        public static List<int> GetDepartmentChildren(int ID)
        {
            var list = new List<int>();
            Department dept;

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                Departments departments = Departments.Instance(cn);

                dept = departments.Details(ID);

                if (dept != null)
                {
                    departments.LoadAll(dept.NodeID, dept.ID).ForEach(x =>
                     {
                         if (x.ParentID == dept.ID)
                             list.Add(x.ID);
                     });
                }
            }

            // The connection is already closed here, so each recursion level holds only its own
            // short-lived connection.
            if (list.Count > 0)
            {
                var tempList = new List<int>();
                foreach (var item in list)
                {
                    tempList.AddRange(AccountsSummaryManager.GetDepartmentChildren(item));
                }
                list.AddRange(tempList);
            }

            return list;
        }

        /// <summary>
        /// Row is ignored. Columns 2 to 4 (plan ID, number count, ID) are ints, 7 (Balance) is
        /// decimal, and 10 to 12 (the three dates) are DateTime.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 2:
                case 3:
                case 4:
                    return typeof(int);
                case 7:
                    return typeof(decimal);
                case 10:
                case 11:
                case 12:
                    return typeof(DateTime);
                default:
                    return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Non-PDF formats use a fixed width. For PDF, 800 is split among the visible columns:
            // 4 visible give 200 each, and 0 visible makes the division throw.
            if (Format != ExportTo.Pdf)
                return 250;

            return 800 / GetTableColumns().Count(x => x);
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            // Visibility comes from the inherited column list, looked up by the same index used in
            // ColumnHeaders.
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
        /// Null strings become empty. Numbers and nullable dates use the default ToString, which
        /// follows the current culture.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return ForExport[row].Name ?? "";
                case 1: return ForExport[row].NumberIP ?? "";
                case 2: return ForExport[row].PlaneID.ToString();
                case 3: return ForExport[row].DNsCount.ToString();
                case 4: return ForExport[row].ID.ToString();
                case 5: return ForExport[row].Description ?? "";
                case 6: return ForExport[row].Contract ?? "";
                case 7: return ForExport[row].Balance.ToString();
                case 8: return ForExport[row].Information ?? "";
                case 9: return ForExport[row].AllDNs ?? "";
                case 10: return ForExport[row].ContractDate?.ToString() ?? "";
                case 11: return ForExport[row].DateOn?.ToString() ?? "";
                case 12: return ForExport[row].DateOff?.ToString() ?? "";
                case 13: return ForExport[row].AccountID ?? "";
                case 14: return ForExport[row].DNDesciption ?? "";
                default: return string.Empty;
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 is the header row. Negative balances, meaning the subscriber owes money, are
        /// shown in bold.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
                return Style.Value.GetHeadStyle();

            if (ForExport[row].Balance < 0)
                return Style.Value.GetBoldStyle();

            return Style.Value.GetRegularStyle();
        }
    }
}
