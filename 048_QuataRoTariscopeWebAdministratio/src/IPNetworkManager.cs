/*
 * Manages the IP network entries kept under a given ID, along with the rate and category lookups
 * that describe them. Every operation opens its own connection from TariscopeSettings and goes
 * through the Instance objects of IPNetworks, Tarifs or Categories, mapping the stored TarifID to
 * the model's RateID and back. Load supplies a list that Search and Sort then filter and order in
 * memory, while GetIPNetwork, Add, Edit and Delete act on single entries. For export, a caller
 * fills ForExport and Format, and the ITariscopeExportTable members then read a six-column table
 * from that list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Shared.Export;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class IPNetworkManager : CookieBase<IPNetworkModel>, IExport, ITariscopeExportTable
    {
  
        public String[] ColumnHeaders = new String[] { "ID", "Description", "Network", "Mask", "Rate", "Category" };

        /// <summary>
        /// Built on the first access to Value, so no wrapper exists until a table or cell style is
        /// asked for.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public IPNetworkManager() : base("IPNetwor") { }
        public override void InitColumns()
        {
            this.Columns = new Dictionary<string, bool>();         
        }
        /// <summary>
        /// "Rate" and "Category" sort by the numeric RateID and CategoryID rather than by names; an
        /// unmatched SortColumnName, "ID" among them, returns the list unchanged.
        /// </summary>
        public override List<IPNetworkModel> Sort(List<IPNetworkModel> list)
        {
            switch (SortColumnName)
            {
                case "Description": return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
                case "Network": return IsAsc ? list.OrderBy(item => item.Network).ToList() : list.OrderByDescending(item => item.Network).ToList();
                case "Mask": return IsAsc ? list.OrderBy(item => item.Mask).ToList() : list.OrderByDescending(item => item.Mask).ToList();
                case "Rate": return IsAsc ? list.OrderBy(item => item.RateID).ToList() : list.OrderByDescending(item => item.RateID).ToList();
                case "Category": return IsAsc ? list.OrderBy(item => item.CategoryID).ToList() : list.OrderByDescending(item => item.CategoryID).ToList();
                default: return list;
            }
        }

        /// <summary>
        /// Builds an ID-to-name map of the rates loaded for the given ID, suited to a selection
        /// list; Dictionary.Add throws if two loaded rates share an ID.
        /// </summary>
        public Dictionary<int, string> GetRateList(int ID)
        {
            Dictionary<int, string> dict = new Dictionary<int, string>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in Tarifs.Instance(con).Load(ID))
                {
                    dict.Add(item.ID, item.Name);
                }
            }
            return dict;
        }

        /// <summary>
        /// Reads one stored entry and copies it into a model, with TarifID becoming RateID.
        /// </summary>
        public IPNetworkModel GetIPNetwork(int id)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var ip = IPNetworks.Instance(con).Details(id);
                return new IPNetworkModel { ID = ip.ID, Network = ip.Network, Mask = ip.Mask, RateID = ip.TarifID, CategoryID = ip.CategoryID, Description = ip.Description };
            }
        }
        /// <summary>
        /// Builds the same kind of ID-to-name map as GetRateList, but over every loaded category
        /// with no ID filter.
        /// </summary>
        public Dictionary<int, string> GetCategoryList()
        {
            Dictionary<int, string> dict = new Dictionary<int, string>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in Categories.Instance(con).Load())
                {
                    dict.Add(item.ID, item.Name);
                }
            }
            return dict;
        }
        /// <summary>
        /// Copies each entry loaded for the ID into a model; the connection is disposed after the
        /// loop.
        /// </summary>
        public List<IPNetworkModel> Load(int ID)
        {
            List<IPNetworkModel> list = new List<IPNetworkModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in  IPNetworks.Instance(con).Load(ID))
                {
                    list.Add(new IPNetworkModel {ID = item.ID, Network = item.Network, Mask = item.Mask, RateID = item.TarifID, CategoryID = item.CategoryID, Description = item.Description });
                }
            }
            return list; 
        }
        /// <summary>
        /// Keeps items whose description, network or mask contains the search text, compared in
        /// lower case, so "office" keeps a description "Main Office". A blank search returns the
        /// input list itself, unfiltered.
        /// </summary>
        public List<IPNetworkModel> Search(List<IPNetworkModel> list, string Search)
        {
            if (String.IsNullOrWhiteSpace(Search)) return list;
            List<IPNetworkModel> ls = new List<IPNetworkModel>();
            foreach (var item in list)
            {
                bool descr = false, netw = false, mask = false;
                if (String.IsNullOrWhiteSpace(Search)) descr = true;
                else
                {
                    descr = item.Description.ToLower().Contains(Search.ToLower());
                    netw = item.Network.ToLower().Contains(Search.ToLower());
                    mask = item.Mask.ToLower().Contains(Search.ToLower());
                }
                if ((descr || netw || mask) == true) ls.Add(item);
            }
            return ls;
        }

        public bool Delete(int id)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return IPNetworks.Instance(con).Delete(id);
            }
        }
        /// <summary>
        /// True when the DAL's Add returns a positive value; its arguments run ID first, then
        /// network, mask, description, category and rate.
        /// </summary>
        public bool Add(IPNetworkModel ipnm, int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return IPNetworks.Instance(con).Add(ID, ipnm.Network, ipnm.Mask, ipnm.Description, ipnm.CategoryID, ipnm.RateID) > 0;
            }
           
        }
        /// <summary>
        /// Fetches the stored entry, overwrites description, network, mask, category and rate, then
        /// saves, so only those five fields change.
        /// </summary>
        public bool Edit(IPNetworkModel ipnm)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var tariscopeObj = IPNetworks.Instance(con);
                var d = tariscopeObj.Details(ipnm.ID);
                d.Description = ipnm.Description;
                d.Network = ipnm.Network;
                d.Mask = ipnm.Mask;
                d.CategoryID = ipnm.CategoryID;
                d.TarifID = ipnm.RateID;
                return tariscopeObj.Save(d);
            }
        }

        #region Export

        /// <summary>
        /// Must be set before RowsCount or GetCellText is used, since both index it directly.
        /// </summary>
        public List<IPNetworkModel> ForExport { get; set; }

        public ExportTo Format { get; set; }
        /// <summary>
        /// Agrees with the six ColumnHeaders entries read by GetColumnName.
        /// </summary>
        public int ColumnsCount { get { return 6; } }

        public int RowsCount { get { return this.ForExport.Count; } }

        /// <summary>
        /// Only the ID column is typed as int; the rate and category IDs are exported as text.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            if (column == 0)
            {
                return typeof(int);
            }
            else
            {
                return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Excel output uses 130 per column, and other formats use 200.
            return this.Format != ExportTo.Excel ? 200 : 130;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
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
        /// Rate and category columns show the stored numbers, not names, so an entry with RateID 7
        /// exports "7".
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return this.ForExport[row].ID.ToString() ?? "";
                case 1: return this.ForExport[row].Description ?? "";
                case 2: return this.ForExport[row].Network ?? "";
                case 3: return this.ForExport[row].Mask ?? "";
                case 4: return this.ForExport[row].RateID.ToString() ?? "";
                case 5: return this.ForExport[row].CategoryID.ToString() ?? "";
                default: return "";
            }
        }

        
        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 receives the head style, and every other row receives the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row != -1)
            {
                return Style.Value.GetRegularStyle();
            }
            else
            {
                return Style.Value.GetHeadStyle();
            }
        }

        #endregion

    }
}
