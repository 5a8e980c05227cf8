/*
 * Manages call providers for a web administration page. It reads them through the CallProviders
 * data layer over a connection from TariscopeSettings, filters and sorts the resulting
 * ProviderModel lists, and adds, edits and deletes providers. Each database method opens its own
 * connection and disposes of it before returning, so no connection is shared between calls. The
 * same object also acts as an export table whose rows come from ForExport, so that list must be
 * set before any row or cell member is used. Providers for import can also be read from a JSON
 * file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Data.SqlClient;

using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Export;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ProvidersManager : CookieBase<ProviderModel>, IExport, QuataRo.Shared.Export.ITariscopeExportTable
    {
        /// <summary>
        /// Header texts indexed by column number for GetColumnName; only the first three entries
        /// fall within ColumnsCount.
        /// </summary>
        public string[] ProviderColumnHeaders = new string[] { "ID", "Name", "Description", "Copy" };

        /// <summary>
        /// Lazy, so the style wrapper is created only when a style is first requested.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public List<ProviderModel> ForExport { get; set; }

        public ExportTo Format { get; set; }

        public ProvidersManager() : base("Providers")
        {
        }

        /// <summary>
        /// Three exported columns, matching cases 0 to 2 in GetCellText: ID, Name and Description.
        /// </summary>
        public int ColumnsCount => 3;

        /// <summary>
        /// Reads ForExport directly, so it throws if ForExport was not assigned.
        /// </summary>
        public int RowsCount => ForExport.Count;

        public Type GetCellType(int row, int column)
        {
            // Column 0 carries the numeric provider ID; every other column is text.
            if (column == 0)
                return typeof(int);
            return typeof(string);
        }

        public string GetColumnName(int column) => ProviderColumnHeaders[column];

        public int GetColumnWidth(int column) => 260;

        public int GetColumnHeadersHeight() => 30;

        public bool GetColumnVisible(int column) => true;

        public bool GetRowVisible(int row) => true;

        public int GetRowHeight(int row) => 20;

        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return ForExport[row].ID.ToString() ?? "";
                // Null names and descriptions are exported as empty strings.
                case 1: return ForExport[row].Name ?? "";
                case 2: return ForExport[row].Description ?? "";
                default: return string.Empty;
            }
        }

        public QuataRo.Shared.Export.ExportStyle GetTableStyle() => Style.Value.GetRegularStyle();

        public QuataRo.Shared.Export.ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 stands for the header row and gets the head style; every data row gets the
            // regular style.
            if (row == -1)
                return Style.Value.GetHeadStyle();
            return Style.Value.GetRegularStyle();
        }

        public override void InitColumns()
        {
            // Starts with an empty column map, so no column entries are registered for this list.
            Columns = new Dictionary<string, bool>();
        }

        public override List<ProviderModel> Sort(List<ProviderModel> list)
        {
            // SortColumnName and IsAsc come from the base class; any other name, including null,
            // returns the same list instance unsorted, while matched names return a new list.
            switch (SortColumnName)
            {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList()
                                 : list.OrderByDescending(item => item.ID).ToList();
                case "Name":
                    return IsAsc ? list.OrderBy(item => item.Name).ToList()
                                 : list.OrderByDescending(item => item.Name).ToList();
                case "Description":
                    return IsAsc ? list.OrderBy(item => item.Description).ToList()
                                 : list.OrderByDescending(item => item.Description).ToList();
                default:
                    return list;
            }
        }

        public List<ProviderModel> Load()
        {
            var list = new List<ProviderModel>();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (CallProvider provider in CallProviders.Instance(connection).Load())
                {
                    // The provider with ID 1 is left out here, and GetProvidersMenu applies the
                    // same filter.
                    if (provider.ID != 1)
                    {
                        list.Add(new ProviderModel
                        {
                            ID = provider.ID,
                            Name = provider.Name,
                            Description = provider.Description
                        });
                    }
                }
            }

            return list;
        }

        public List<ProviderModel> Search(List<ProviderModel> list, string Search)
        {
            // A blank search returns the original list itself, not a copy.
            if (string.IsNullOrWhiteSpace(Search))
                return list;

            var result = new List<ProviderModel>();

            foreach (ProviderModel provider in list)
            {
                bool src1 = false;
                bool src2 = false;

                if (string.IsNullOrWhiteSpace(Search))
                {
                    src1 = true;
                }
                else
                {
                    // Case-insensitive substring match on Name or Description; for example, "tel"
                    // matches the name "Telecom". Both fields must be non-null, because ToLower is
                    // called on them.
                    src1 = provider.Name.ToLower().Contains(Search.ToLower());
                    src2 = provider.Description.ToLower().Contains(Search.ToLower());
                }

                if (src1 || src2)
                    result.Add(provider);
            }

            return result;
        }

        /// <summary>
        /// Same source and ID filter as Load, but each item carries the incoming and outgoing
        /// provider IDs instead of the description.
        /// </summary>
        public List<ProviderModel> GetProvidersMenu()
        {
            var list = new List<ProviderModel>();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (CallProvider provider in CallProviders.Instance(connection).Load())
                {
                    if (provider.ID != 1)
                    {
                        list.Add(new ProviderModel
                        {
                            ID = provider.ID,
                            Name = provider.Name,
                            IID = provider.IncomingProviderID,
                            OID = provider.OutgoingProviderID
                        });
                    }
                }
            }

            return list;
        }

        public bool Delete(int id)
        {
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    CallProviders dal = CallProviders.Instance(connection);
                    // The record is read before deletion so its incoming and outgoing IDs are
                    // still available afterwards for cleaning up telephone code settings.
                    CallProvider Provider = dal.Details(id);

                    bool flag = dal.Delete(id);

                    // Telephone code settings for both directions are removed only when the
                    // provider delete reported success.
                    if (flag)
                    {
                        DAL.TelephoneCodes codes = DAL.TelephoneCodes.Instance(connection);
                        codes.DeleteSettingsForCallProvider(Provider.IncomingProviderID);
                        codes.DeleteSettingsForCallProvider(Provider.OutgoingProviderID);
                    }

                    return flag;
                }
            }
            catch
            {
                // Any exception, including a failure to open the connection or a missing record,
                // is reported as false.
                return false;
            }
        }

        public int Add(string name, string desc)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                CallProviders dal = CallProviders.Instance(connection);

                // dal.Add takes only the name, so the description is written by reloading the new
                // record and saving it. The returned ID is the one from Add whatever Save returns.
                int id = dal.Add(name);

                CallProvider provider = dal.Details(id);
                provider.Description = desc;
                dal.Save(provider);

                return id;
            }
        }

        public bool Edit(int id, string name, string desc)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                CallProviders dal = CallProviders.Instance(connection);

                CallProvider provider = dal.Details(id);
                provider.Name = name;
                provider.Description = desc;

                // Reports success when Save returns a positive value.
                return dal.Save(provider) > 0;
            }
        }

        public ProviderModel GetProviderInfo(int id)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // The Details result is used without a null check, so an unknown ID fails when the
                // model is built.
                CallProvider Provider = CallProviders.Instance(connection).Details(id);

                var model = new ProviderModel
                {
                    ID = Provider.ID,
                    Name = Provider.Name,
                    Description = Provider.Description,
                    IID = Provider.IncomingProviderID,
                    OID = Provider.OutgoingProviderID
                };

                return model;
            }
        }

        /// <summary>
        /// Opens a connection just for this single lookup; GetProviderName works the same way.
        /// </summary>
        public bool IsOutgoing(int CallProviderID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return CallProviders.Instance(connection).IsOutgoing(CallProviderID);
            }
        }

        public string GetProviderName(int CallProviderID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return CallProviders.Instance(connection).GetName(CallProviderID);
            }
        }

        public List<ImportOnlineProviderModel> GetProvidersToImport(string Path)
        {
            // Reads the whole file as text, deserializes it into ImportOnlineModel and returns its
            // Data list; a missing file or malformed JSON throws to the caller.
            return JsonConvert.DeserializeObject<ImportOnlineModel>(File.ReadAllText(Path)).Data;
        }
    }
}
