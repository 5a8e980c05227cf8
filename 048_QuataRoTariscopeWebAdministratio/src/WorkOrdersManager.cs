/*
 * Manages work orders for the web administration: loads, filters, sorts, saves, cancels and
 * deletes orders, and replaces their performers and linked abonents or departments. Most data
 * methods open their own connection from TariscopeSettings and use a WorkOrders data manager over
 * it. An order is linked either to abonents or to departments; GetLinked reports which, and
 * GetLinkedAbonentsIds expands departments into their abonents for ProcessEndAction and
 * AppendLinkedAddreses. Notify picks a mail subject and text from the order's state and sends it
 * only if that state's notify flag is set. The class is also an export table source, so Format and
 * ForExport must be set before the table getters are called.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Mailer;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class WorkOrdersManager : CookieBase<WorkOrder>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Фон и шрифты для expot таблиц 
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        /// <summary>
        /// Seven headers, indexed by column number in GetColumnName; their order must match the
        /// cases in GetCellText and the count that ColumnsCount returns.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Title", "Code", "Rec date", "Start work", "End work", "Deadline", "Responsible" };

        public WorkOrdersManager() : base("WorkOrders") { }

        /// <summary>
        /// Returns whatever WorkOrders.Save returns for the order; the connection is disposed as
        /// soon as the call ends.
        /// </summary>
        public int SaveOrder(WorkOrder order)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                return manager.Save(order);
            }
        }

        /// <summary>
        /// Changes the caller's order object before saving, so the caller sees the new EndComment,
        /// EndWork and State even if Save throws. EndWork takes local time from DateTime.Now.
        /// </summary>
        public int CompleteOrder(WorkOrder order, string Commentary)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                order.EndComment = Commentary;
                order.EndWork = DateTime.Now;
                order.State = OrderStateEnum.Completed;

                return manager.Save(order);
            }
        }

        /// <summary>
        /// По запросу пользователя
        /// Активировать сервисы или начислить сумму на лицевой
        /// </summary>
        /// <param name="WorkOrderId">ID заявки</param>
        public void ProcessEndAction(int WorkOrderId)
        {
            // Reads the order over its own connection before the connection used for charging is
            // opened.
            var order = GetWorkOrder(WorkOrderId);

            // Only ChargeService orders do anything; every other end action type returns without
            // touching accounts.
            if (order.EndActionType != OrderEndActionEnum.ChargeService) { return; }

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                // Resolved before charging: either the directly linked abonents or every abonent
                // of each linked department. An order with nothing linked yields an empty list, so
                // nothing is charged.
                var addresses = GetLinkedAbonentsIds(order.ID);

                var accounts = Accounts.Instance(connection);
                try
                {
                    // A scenario that fails to parse, or a failure partway through charging, is
                    // logged and passed on to the caller. Abonents charged before the failure
                    // stay charged.
                    var scenario = JsonConvert.DeserializeObject<WorkOrderChargeServiceScenario>(order.EndActionScenario);

                    foreach (var item in addresses)
                    {
                        // Each abonent gets one custom service dated now, using ServiceID, Cost,
                        // Amount and Description from the scenario; a null description is sent as
                        // an empty string. The ID list is not deduplicated, so an ID that occurs
                        // twice is charged twice.
                        accounts.AddCustomService(item, DateTime.Now, scenario.ServiceID, scenario.Cost, scenario.Amount, scenario.Description ?? "", null);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Replaces the whole performer set: first clears it, then adds each login in array order.
        /// An empty array leaves the order with no performers. If an add throws, only the
        /// performers added before it remain.
        /// </summary>
        public void UpdatePerformers(int WorkOrderId, string[] Performers)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                manager.ClearPerformers(WorkOrderId);
                foreach (var item in Performers)
                {
                    manager.AddPerformer(WorkOrderId, item);
                }
            }
        }

        /// <summary>
        /// <param name="Source">1 - абоненты, 2 - отделы</param>
        /// </summary>
        public void UpdateLinked(int WorkOrderId, int Source, string[] Linked)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                // Existing links are cleared through ClearAbonents before either branch runs.
                manager.ClearAbonents(WorkOrderId);
                
                // Source 1 links abonents; any other value, not only 2, links departments.
                if (Source == 1)
                {
                    foreach (var item in Linked)
                    {
                        manager.AddLinkedAbonent(WorkOrderId, item);
                    }
                }
                else
                {
                    foreach (var item in Linked)
                    {
                        manager.AddLinkedDepartment(WorkOrderId, item);
                    }
                }
                
            }
        }

        public void AppendLinkedAddreses(int WorkOrderId)
        {
            var ids = GetLinkedAbonentsIds(WorkOrderId);
            
            // When no abonents resolve, nothing is read or saved and the description stays as it
            // is.
            if(ids.Count > 0)
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    var linkedAbonents = Abonents.Instance(connection);
                    
                    List<string> addresses = new List<string>();

                    foreach (var item in ids)
                    {
                        var abonent = linkedAbonents.Details(item);
                        // Each entry is formatted as "FullName (address)". For two abonents the
                        // joined text is "A (x), B (y)".
                        addresses.Add(abonent.FullName + " (" + abonent.GetAddress(connection) + ")");
                    }

                    string addresses_str = string.Join(", ", addresses);

                    var order = GetWorkOrder(WorkOrderId);
                    // The Contains check stops the same list from being appended twice. If the
                    // linked set or an address changes, a new line is added and the old one stays.
                    // A null description becomes "\n" followed by the list, because concatenating
                    // null gives an empty string.
                    if (!(order.Description ?? "").Contains(addresses_str))
                    {
                        order.Description = order.Description + "\n" + addresses_str;
                        // SaveOrder opens a second connection while this one is still open.
                        SaveOrder(order);
                    }
                    
                }
            }
        }

        #region CookieBase override
        /// <summary>
        /// No toggleable columns are registered; the dictionary is replaced with an empty one.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// An unknown or null SortColumnName returns the same list instance unchanged; every known
        /// name returns a new sorted list. Deadline orders by GetDeadLine() rather than the
        /// Deadline property, and ResponsiblePerson orders by the ResponsiblePersonId value.
        /// </summary>
        public override List<WorkOrder> Sort(List<WorkOrder> list)
        {
            switch (this.SortColumnName)
            {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
                case "State":
                    return IsAsc ? list.OrderBy(item => item.State).ToList() : list.OrderByDescending(item => item.State).ToList();
                case "Title":
                    return IsAsc ? list.OrderBy(item => item.Title).ToList() : list.OrderByDescending(item => item.Title).ToList();
                case "Code":
                    return IsAsc ? list.OrderBy(item => item.Code).ToList() : list.OrderByDescending(item => item.Code).ToList();
                case "RecDate":
                    return IsAsc ? list.OrderBy(item => item.RecDate).ToList() : list.OrderByDescending(item => item.RecDate).ToList();
                case "StartWork":
                    return IsAsc ? list.OrderBy(item => item.StartWork).ToList() : list.OrderByDescending(item => item.StartWork).ToList();
                case "EndWork":
                    return IsAsc ? list.OrderBy(item => item.EndWork).ToList() : list.OrderByDescending(item => item.EndWork).ToList();
                case "Deadline":
                    return IsAsc ? list.OrderBy(item => item.GetDeadLine()).ToList() : list.OrderByDescending(item => item.GetDeadLine()).ToList();
                case "ResponsiblePerson":
                    return IsAsc ? list.OrderBy(item => item.ResponsiblePersonId).ToList() : list.OrderByDescending(item => item.ResponsiblePersonId).ToList();
                default:
                    return list;
            }
        }
        #endregion

        public WorkOrder GetWorkOrder(int ID)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                return manager.Details(ID);
            }
        }

        /// <summary>
        /// Returns every order from WorkOrders.Details() with no filtering; Filter narrows that
        /// result in memory.
        /// </summary>
        public List<WorkOrder> Load()
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return WorkOrders.Instance(connection).Details();
            }
        }

        /// <summary>
        /// Conditions are chained onto a deferred query that runs once, at the final ToList.
        /// </summary>
        public List<WorkOrder> Filter(System.Collections.Generic.IEnumerable<WorkOrder> list, string Param, DateTime? From, DateTime? To, params OrderStateEnum[] States)    // list - аргумент из функции Load
        {
            if (!string.IsNullOrWhiteSpace(Param))
            {
                // Param is matched as given against lowercased Title, Code and Description. Param
                // must therefore already be lowercase: "Fix" never matches, but "fix" matches a
                // title of "Fix pump".
                list = list.Where(x => x.Title.ToLower().Contains(Param) || x.Code.ToLower().Contains(Param) || x.Description.ToLower().Contains(Param));
            }
            // Both bounds are inclusive on RecDate, and either one can be omitted on its own.
            if (From != null)
                list = list.Where(x => x.RecDate >= From);
            if (To != null)
                list = list.Where(x => x.RecDate <= To);
            // Orders whose state is not in States are dropped, so calling with no states returns
            // an empty list. Orders with IsPrefub set are never returned.
            return list.Where(x => States.Contains(x.State) && !x.IsPrefub).ToList();
        }

        /// <summary>
        /// Получение линкованных с заявкой сущностей
        /// </summary>
        /// <param name="WorkOrderId">ID заявки</param>
        /// <returns>Item1 - true: абоненты, false: отделы; Item2 - id через запятую</returns>
        public (bool, string) GetLinked(int WorkOrderId)
        {
            // Abonents take priority: departments are only read when no abonents are linked. For
            // linked abonents "5" and "9", the result is (true, "5,9"). For departments "3" and
            // nothing else, it is (false, "3").
            var result = true;
            string listIds = string.Empty;
            List<string> ids = new List<string>();

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                ids = manager.GetLinkedAbonents(WorkOrderId);

                if (ids.Count == 0)
                {
                    ids = manager.GetLinkedDepartments(WorkOrderId);
                    result = false;
                }
                // With neither kind linked, the result goes back to true with an empty string.
                // GetLinkedAbonentsIds parses that to an empty list.
                if(ids.Count == 0)
                {
                    result = true;
                    return (result, listIds);
                }
                listIds = string.Join(",", ids);
            }
            return (result, listIds);
        }

        /// <param name="WorkId"></param>
        /// <param name="IncludeResponsible">Включая ответственного</param>
        /// <returns>List logins</returns>
        public List<string> GetOrderPersons(int WorkId, bool IncludeResponsible)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                var performers = manager.GetPerformers(WorkId);
                // The order is read even when IncludeResponsible is false.
                var responsiblePerson = manager.Details(WorkId);

                // The responsible login is appended last, and only if it is not already a
                // performer, so it appears once.
                if (IncludeResponsible && !performers.Contains(responsiblePerson.ResponsiblePersonId))
                {
                    performers.Add(responsiblePerson.ResponsiblePersonId);
                }
                return performers;
            }
        }

        /// <summary>
        /// Runs one query per linked abonent ID and formats each row as "FullName (FirstDN)". IDs
        /// with no matching row are skipped. The result is a comma-separated string, or empty when
        /// nothing is linked.
        /// </summary>
        public string GetAbonents(int WorkOrderId)
        {
            List<string> result = new List<string>();
            List<string> ids = new List<string>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                ids = manager.GetLinkedAbonents(WorkOrderId);

                foreach (var item in ids)
                {
                    using (var cmd = MSSQL.NewQuery(connection, "select FullName, FirstDN from ab_mc_abonents where ID=@ID"))
                    {
                        cmd.Parameters.AddWithValue("@ID", item);
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                result.Add(String.Format("{0} ({1})", reader[0], reader[1]));
                            }
                        }
                    }
                }
            }
            return string.Join(", ", result);
        }

        /// <summary>
        /// Same pattern as GetAbonents, but over linked departments. It returns their names joined
        /// with ", ", and IDs without a row are skipped.
        /// </summary>
        public string GetDepartments(int WorkOrderId)
        {
            List<string> result = new List<string>();
            List<string> ids = new List<string>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                ids = manager.GetLinkedDepartments(WorkOrderId);

                foreach (var item in ids)
                {
                    using (var cmd = MSSQL.NewQuery(connection, "select Name from Departments where ID=@ID"))
                    {
                        cmd.Parameters.AddWithValue("@ID", item);
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                result.Add(reader[0].ToString());
                            }
                        }
                    }
                }
            }
            return string.Join(", ", result);
        }

        /// <summary>
        /// Получение всех связанных адресов
        /// </summary>
        /// <remarks>Если в заявку добавлены абоненты, метод вернет их, а если
        /// заявка линкована с отделом, то метод вернет всех абонентов этого отдела</remarks>
        public List<int> GetLinkedAbonentsIds(int WorkOrderId)
        {
            // проверить, заявка линкована с отделом или с абонентами
            var (res1, ids) = GetLinked(WorkOrderId);   // res1 - = true - абоненты ; = false - отделы
            // Accumulates integer abonent IDs from either branch below.
            var list = new List<int>();

            if (res1)       // абоненты
            {
                // TryParse skips pieces that are not numbers, including the single empty piece
                // produced when nothing is linked.
                var idIds = ids.Split(',');  // массив всех id абонентов
                foreach (var item in idIds)
                {
                    if (int.TryParse(item, out int accountId))
                    {
                        list.Add(accountId);
                    }
                }
            }
            else
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    var listIds = ids.Split(',');       // массив всех id отделов
                    foreach (var item in listIds)
                    {
                        // Each department is expanded through the ab_getabonentsfordepartment
                        // database function, one query per department. Results are appended in
                        // department order, and duplicates are not removed.
                        using (var cmdDepartments = MSSQL.NewQuery(connection, "SELECT ID FROM dbo.ab_getabonentsfordepartment(@DepartmentID)"))
                        {
                            cmdDepartments.Parameters.AddWithValue("@DepartmentID", item);
                            using (var readerDepartments = cmdDepartments.ExecuteReader())
                            {
                                while (readerDepartments.Read())
                                {
                                    if (int.TryParse(readerDepartments[0].ToString(), out int accountId))
                                    {
                                        list.Add(accountId);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Отменить заявку
        /// </summary>
        /// <param name="ID">ID заявки</param>
        public bool CancelOrder(int ID)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var manager = WorkOrders.Instance(connection);
                var workOrder = manager.Details(ID);
                // Only NewOrder and InAction orders can be cancelled. Completed or already
                // cancelled orders return false and are not saved.
                if (workOrder.State == OrderStateEnum.NewOrder || workOrder.State == OrderStateEnum.InAction)
                {
                    workOrder.State = OrderStateEnum.Canceled;
                    manager.Save(workOrder);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Удаление заявки
        /// </summary>
        /// <param name="ID">ID заявки</param>
        public bool DeleteOrder(int ID)
        {
            // Failures are logged and reported as false instead of being thrown, unlike
            // ProcessEndAction, which rethrows.
            try
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    var manager = WorkOrders.Instance(connection);
                    manager.Delete(ID);
                    return true;
                }
            }
            catch(Exception ex)
            {
                Logger.Exception(ex);
            }
            return false;
        }

        /// <summary>
        /// Отправка письма на почту
        /// </summary>
        /// <param name="Email">Почта</param>
        /// <param name="WorkOrderId">ID заявки</param>
        public async Task Notify(string Email, int WorkOrderId)
        {
            // A blank address returns before the order is even loaded.
            if(string.IsNullOrWhiteSpace(Email))
            {
                return;
            }

            string mailSubject = string.Empty;
            string mailMessage = string.Empty;

            WorkOrder workOrder;
            bool isNotify;

            // The order is read and the connection closed before any mail work starts.
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var m = WorkOrders.Instance(connection);
                workOrder = m.Details(WorkOrderId);
            }

            // NewOrder and Canceled check NotifyResponsiblePerson, while InAction and Completed
            // check NotifyIssuer. Any other state sends nothing. Email is used as given whichever
            // flag applies, so choosing the recipient is left to the caller.
            switch (workOrder.State)
            {
                case OrderStateEnum.NewOrder:
                    mailSubject = "You have a new order";
                    mailMessage = "Title: " + workOrder.Title + "\nDescription: " + workOrder.Description + ".\n\nLog into Tariscope to get more detailed information.";
                    isNotify = workOrder.NotifyResponsiblePerson;
                    break;
                case OrderStateEnum.Canceled:
                    mailSubject = "The order canceled";
                    mailMessage = "Order (" + workOrder.Title + " - " + workOrder.Code + ") canceled.\n\nLog into Tariscope to get more detailed information.";
                    isNotify = workOrder.NotifyResponsiblePerson;
                    break;
                case OrderStateEnum.InAction:
                    mailSubject = "The order taken to work";
                    // StartWork and EndWork are formatted with the current culture's default
                    // format.
                    mailMessage = string.Format("Order ({0} - {1}) taken to work at {2}.\n\nLog into Tariscope to get more detailed information.", workOrder.Title, workOrder.Code, workOrder.StartWork);
                    isNotify = workOrder.NotifyIssuer;
                    break;
                case OrderStateEnum.Completed:
                    mailSubject = "The order completed";
                    mailMessage = string.Format("Order ({0} - {1})  tcompleted at {2}.\n\nLog into Tariscope to get more detailed information.", workOrder.Title, workOrder.Code, workOrder.EndWork);
                    isNotify = workOrder.NotifyIssuer;
                    break;
                default:
                    isNotify = false;
                    break;
            }

            if (isNotify)
            {
                // Mailer settings are loaded from the configured file and decrypted each time a
                // mail is actually sent.
                var config = ConfigurationLoader.Load<MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                config.Decrypt();

                await new Mailer.Mailer(config).SendAsync(Email, mailSubject, mailMessage);
            }
        }

        #region IExport
        /// <summary>
        /// Формат документа
        /// </summary>
        public ExportTo Format { get; set; }

        /// <summary>
        /// Заявки для экспорта
        /// </summary>
        public List<WorkOrder> ForExport { get; set; }

        #region IExportTable
        /// <summary>
        /// Fixed at seven, matching ColumnHeaders and the GetCellText cases.
        /// </summary>
        public int ColumnsCount => 7;
        /// <summary>
        /// Reads ForExport directly, so ForExport must be assigned before export starts.
        /// </summary>
        public int RowsCount => ForExport.Count;

        /// <summary>
        /// Every cell is exported as text, which matches GetCellText.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        /// <summary>
        /// A column outside 0 to 6 throws from the array indexer.
        /// </summary>
        public string GetColumnName(int column) => ColumnHeaders[column];

        public int GetColumnWidth(int column)
        {
            // Any Format other than the enum's default value gets columns 180 wide; the default
            // gets 100.
            return (Format != default(ExportTo)) ? 180 : 100;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column) => true;

        public bool GetRowVisible(int row) => true;

        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Columns follow ColumnHeaders order. An unknown column yields an empty string, but a row
        /// outside ForExport throws from the list indexer.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return ForExport[row].Title ?? "";
                case 1:
                    return ForExport[row].Code ?? "";
                case 2:
                    // Dates are rendered with ToString in the current culture's format.
                    return ForExport[row].RecDate.ToString() ?? "";
                case 3:
                    return ForExport[row].StartWork.ToString() ?? "";
                case 4:
                    return ForExport[row].EndWork.ToString() ?? "";
                case 5:
                    // Export shows the Deadline property, while the Deadline case in Sort orders
                    // by GetDeadLine().
                    return ForExport[row].Deadline.ToString() ?? "";
                case 6:
                    // The responsible person is exported as its ID value, with null shown as
                    // empty.
                    return ForExport[row].ResponsiblePersonId ?? "";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Стиль всей таблицы
        /// </summary>
        public ExportStyle GetTableStyle() => Style.Value.GetRegularStyle();

        /// <summary>
        /// Стиль ячеек
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column) => row == -1 ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        #endregion
        #endregion IExport
    }
}
