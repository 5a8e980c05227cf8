/*
 * Builds HTML table markup for call and view listings, and turns raw call field codes into
 * localized text. Static dictionaries shared by all requests hold the lookup tables. Each Init
 * method fills its table once from resources, enum localization or the database, and PreInit nulls
 * them all so the next Init reloads. GenerateRowBody sends each cell through
 * GetLocalizedCallViewField, which reads those tables, so the matching Init calls must run before
 * rows are rendered.
 */
using Microsoft.AspNetCore.Html;
using Microsoft.AspNetCore.Mvc.Rendering;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
  public static class TariscopeViewHelper
  {
    /// <summary>
    /// Each map turns a numeric code into display text. All start null and are filled only by the
    /// Init methods.
    /// </summary>
    private static Dictionary<int, string> CallDirections;
    private static Dictionary<int, string> CallType;
    private static Dictionary<int, string> RecType;
    private static Dictionary<int, string> TerminateReason;
    private static Dictionary<int, string> PBXs;
    private static Dictionary<int, string> Nodex;
    private static Dictionary<int, string> Categories;

    /// <summary>
    /// Returns the localized direction for a code, or an empty string if the code is unknown.
    /// InitCallDirections must have run first, because the map starts null.
    /// </summary>
    public static string GetCallDirection(int direction)
    {
      if (CallDirections.ContainsKey(direction))
      {
        return CallDirections[direction];
      }

      return string.Empty;
    }

    /// <summary>
    /// Setting the maps to null makes each Init method rebuild its table on its next call.
    /// </summary>
    public static void PreInit()
    {
      CallDirections = null;
      CallType = null;
      RecType = null;
      TerminateReason = null;
      Nodex = null;
      Categories = null;
      PBXs = null;
    }

    public static void InitCallDirections()
    {
      // A table that is null or empty is rebuilt, so an empty result from the source is retried on
      // every call.
      if (CallDirections == null || CallDirections.Count == 0)
      {
        CallDirections = LocalizationHelper.GetEnumFields<CallDirection>("CallDirection");
      }
    }

    public static void InitCallType()
    {
      if (CallType == null || CallType.Count == 0)
      {
        // Call type codes 0 to 16 are fixed here with resource strings, resolved in the UI culture
        // that is current when this runs.
        CallType = new Dictionary<int, string>
        {
          { 0, Resource.CallType_Unknown },
          { 1, Resource.CallType_Internal },
          { 2, Resource.CallType_Incoming },
          { 3, Resource.CallType_Local },
          { 4, Resource.CallType_National },
          { 5, Resource.CallType_International },
          { 6, Resource.CallType_Mobile },
          { 7, Resource.CallType_Transit },
          { 8, Resource.CallType_CallStart },
          { 9, Resource.CallType_DTTraffic },
          { 10, Resource.CallType_DTDuration },
          { 11, Resource.CallType_VoIP },
          { 12, Resource.CallType_Corporate },
          { 13, Resource.CallType_SMS },
          { 14, Resource.CallType_MMS },
          { 15, Resource.CallType_FreeLine },
          { 16, Resource.CallType_PaidLine }
        };
      }
    }

    public static void InitRecType()
    {
      if (RecType == null || RecType.Count == 0)
      {
        RecType = LocalizationHelper.GetEnumFields<RecordTypeEnum>("RecordType");
      }
    }

    public static void InitTerminateReason()
    {
      if (TerminateReason == null || TerminateReason.Count == 0)
      {
        TerminateReason = LocalizationHelper.GetEnumFields<EnumTerminateReason>("TerminateReason");
      }
    }

    public static void InitPBXs()
    {
      if (PBXs == null || PBXs.Count == 0)
      {
        // The map is assigned before loading, so if the query throws it stays empty and the next
        // call retries. A duplicate ID from the database makes Add throw.
        PBXs = new Dictionary<int, string>();

        using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
        {
          QuataRo.Tariscope.DAL.PBXs pbx = QuataRo.Tariscope.DAL.PBXs.Instance(connection);

          foreach (PBX p in pbx.Load())
          {
            PBXs.Add(p.ID, p.Name);
          }
        }
      }
    }

    public static void InitNodes()
    {
      if (Nodex == null || Nodex.Count == 0)
      {
        Nodex = new Dictionary<int, string>();

        using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
        {
          Nodes nodes = Nodes.Instance(connection);

          foreach (Node n in nodes.Load())
          {
            Nodex.Add(n.ID, n.Name);
          }
        }
      }
    }

    public static void InitCategories()
    {
      if (Categories == null || Categories.Count == 0)
      {
        Categories = new Dictionary<int, string>();

        using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
        {
          QuataRo.Tariscope.DAL.Categories categories = QuataRo.Tariscope.DAL.Categories.Instance(connection);

          foreach (Category c in categories.LoadList())
          {
            Categories.Add(c.ID, c.Name);
          }
        }
      }
    }

    /// <summary>
    /// Builds the header row: an empty leading cell for the selector column, then one th per item,
    /// paired with ids by position. It returns empty markup when sort, ids or items is null, or
    /// when their counts differ. A sort value of true shows the ascending icon and false the
    /// descending one. A non-empty group map must hold a key for every id. Example: ids
    /// ["ID","CallType"] with sort {"CallType":false} puts the descending icon on the second header
    /// only.
    /// </summary>
    public static HtmlString CreateRowHead(this IHtmlHelper html, Dictionary<string, bool> sort, Dictionary<string, string> group, List<string> ids, List<string> items, List<string> extra)
    {
      if (sort == null || ids == null || items == null || ids.Count != items.Count)
      {
        return new HtmlString(string.Empty);
      }

      string res = "<tr><th></th>";
      int counter = 0;

      foreach (string name in items)
      {
        string sortMark = sort.ContainsKey(ids[counter])
          ? (sort[ids[counter]] ? "<i id=\"sortMark\" data-sfield=\"" + ids[counter] + "\" class=\"fas fa-sort-numeric-up\"></i>" : "<i id=\"sortMark\" data-sfield=\"" + ids[counter] + "\" class=\"fas fa-sort-numeric-down\"></i>")
          : "";

        string groupMark = group.Count != 0 ? "<span id=\"groupMark\">(" + LocalizationHelper.GetGroupingType(group[ids[counter]]) + ")</span>" : "";

        // Columns listed in extra get the hiddenTableCol class. GenerateRowBody applies the same
        // rule, so headers and cells stay aligned.
        res += "<th class=\"" + (extra.Contains(ids[counter]) ? "hiddenTableCol" : "") + "\" data-header-visible=\"true\" data-header-id=\"" + ids[counter] + "\">" + name + " " + groupMark + " " + sortMark + "</th>";
        counter++;
      }

      res += "</tr>";

      return new HtmlString(res);
    }

    /// <summary>
    /// Returns empty markup when the id count and the value count differ.
    /// </summary>
    public static HtmlString CreateRowBody(this IHtmlHelper html, List<string> ids, List<string> types, object[] items, List<string> extra)
    {
      if (ids.Count != items.Length)
      {
        return new HtmlString(string.Empty);
      }

      return new HtmlString(GenerateRowBody(ids, types, items, extra));
    }

    /// <summary>
    /// Renders one row for a saved view. marginLevel sets how many non-breaking spaces indent the
    /// name (two by default), and hidden adds the hidden attribute.
    /// </summary>
    public static HtmlString CreateViewBody(this IHtmlHelper html, ViewModel vm, string dataSource, string user, int marginLevel = 2, bool hidden = false)
    {
      string margins = "";

      for (int i = 0; i < marginLevel; i++)
      {
        margins += "&nbsp;";
      }

      string body = "<tr data-source=\"" + dataSource + "\" " + (hidden ? "hidden" : "") + " data-eusername=\"" + Enc(user) + "\" data-egroup=\"" + Enc(vm.Group) + "\" data-ug=\"" + Enc(user + vm.Group) + "\">" +
                            "<td data-name=\"ID\" hidden>" + Enc(vm.Name) + "</td>" +
                            $"<td data-name=\"OW\" hidden>{vm.OwnerType}</td>" +
                            $"<td data-name=\"Type\" hidden>{vm.ViewType}</td>" +
                            "<td data-name=\"GR\" hidden>" + Enc(vm.Group) + "</td>" +
                            "<td data-name=\"Name\">" + margins + "<i class=\"far fa-plus-square fa-lg\" style=\"opacity: 0;\"/>&nbsp;" + Enc(vm.Name) + "</td>" +
                            "<td data-name=\"TypeString\">" + LocalizationHelper.GetViewType(vm.ViewType) + "</td>" +
                            "<td data-name=\"Owner\">" + Enc(vm.OwnerName) + "</td>" +
                            "<td data-name=\"LE\">" + (vm.LastEdited.HasValue ? vm.LastEdited.Value.ToString() : "") + "</td>" +
                          "</tr>";

      return new HtmlString(body);
    }

    /// <summary>
    /// Converts the value to a string, with null becoming an empty string, and HTML-encodes it for
    /// use in text and attribute values.
    /// </summary>
    private static string Enc(object value)
    {
      return WebUtility.HtmlEncode(Convert.ToString(value));
    }

    /// <summary>
    /// Builds one data row: a selector cell keyed by the ID column, then one cell per value. Each
    /// cell carries its raw value, type and column name as data attributes, and its localized text
    /// as content, with the column id lowercased for the lookup. ids must contain ID, because an
    /// index of -1 would fail. When a ParentCallID column exists, every cell also gets
    /// data-related-id. types is read at the same index as items.
    /// </summary>
    public static string GenerateRowBody(List<string> ids, List<string> types, object[] items, List<string> extra)
    {
      int idIndex = ids.IndexOf("ID");
      int relatedId = ids.IndexOf("ParentCallID");

      string body = $"<tr data-id='{items[idIndex]}'>" +
                      $"<td data-id='{items[idIndex]}' data-selector=\"true\" style=\"cursor: pointer;\">" +
                        $"<i class='fas fa-caret-right' style=\"opacity: .5;\"></i></td>";

      for (int i = 0; i < items.Length; i++)
      {
        body += $"<td class=\"" + (extra.Contains(ids[i]) ? "hiddenTableCol" : "") + "\"" + $"data-id='{Enc(items[idIndex])}' data-name='{Enc(ids[i])}'" + " " +
          (relatedId != -1 ? $"data-related-id=\"{Enc(items[relatedId])}\"" : "") + " " + $"data-value='{Enc(items[i])}' data-type='{Enc(types[i])}' data-selector=\"false\" " +
          $"style=\"cursor: default;\">{Enc(GetLocalizedCallViewField(ids[i].ToLower(), items[i]))}</td>";
      }

      body += "</tr>";

      return body;
    }

    /// <summary>
    /// Pairs values with header keys by position, in the dictionary's enumeration order. Heads
    /// needs at least as many entries as Items.
    /// </summary>
    public static string GenerateDetailsRowBody(Dictionary<string, bool> Heads, object[] Items)
    {
      string body = "<tr>";

      for (int i = 0; i < Items.Length; i++)
      {
        string key = Heads.ElementAt(i).Key;
        body += $"<td data-name='{key}'>{Enc(Items[i])}</td>";
      }

      body += "</tr>";

      return body;
    }

    /// <summary>
    /// Emits one cell per row for the single column at HeadID, each named Heads, with no
    /// surrounding tr, so a column can be laid out as a row.
    /// </summary>
    public static string GenerateDetailsRowBodyLeftOrientation(string Heads, int HeadID, List<object[]> Items)
    {
      string body = "";

      foreach (object[] item in Items)
      {
        body += $"<td data-name='{Heads}'>{Enc(item[HeadID])}</td>";
      }

      return body;
    }

    /// <summary>
    /// Turns a raw field value into display text based on the field name. Direction, type, record
    /// type and release cause are parsed with int.Parse, which throws on non-numeric text. PBX,
    /// node and category ids fall back to 0 when they cannot be parsed. A code missing from its
    /// table returns the original value. Example: calltype "5" gives the International resource
    /// string, while "17" comes back as "17".
    /// </summary>
    public static object GetLocalizedCallViewField(string Name, object Value)
    {
      switch (Name)
      {
        case "calldirection":
          int cd = int.Parse(Value.ToString());
          return CallDirections.ContainsKey(cd) ? CallDirections[cd] : Value;
        case "calltype":
          int ct = int.Parse(Value.ToString());
          return CallType.ContainsKey(ct) ? CallType[ct] : Value;
        case "rectype":
          int rt = int.Parse(Value.ToString());
          return RecType.ContainsKey(rt) ? RecType[rt] : Value;
        case "releasecause":
          int rc = int.Parse(Value.ToString());
          return TerminateReason.ContainsKey(rc) ? TerminateReason[rc] : Value;
        case "pbxid":
          bool pbxIdParse = int.TryParse(Value.ToString(), out int pbxIDValue);
          if (!pbxIdParse)
          {
            pbxIDValue = 0;
          }
          return PBXs.ContainsKey(pbxIDValue) ? PBXs[pbxIDValue] : Value;
        case "nodeid":
          bool nodeIdParse = int.TryParse(Value.ToString(), out int nodeIDValue);
          if (!nodeIdParse)
          {
            nodeIDValue = 0;
          }
          return Nodex.ContainsKey(nodeIDValue) ? Nodex[nodeIDValue] : Value;
        case "categoryid":
          bool categoryIdParse = int.TryParse(Value.ToString(), out int categoryIDValue);
          if (!categoryIdParse)
          {
            categoryIDValue = 0;
          }
          return Categories.ContainsKey(categoryIDValue) ? Categories[categoryIDValue] : Value;
        default:
          return Value;
      }
    }

    /// <summary>
    /// Replaces the header text of the CalledParty column with its short resource string. RowsID
    /// and Columns are indexed in parallel, so Columns needs at least as many entries as RowsID.
    /// </summary>
    public static void ReplaceLongNames(this DisplayViewModel model)
    {
      for (int i = 0; i < model.RowsID.Count; i++)
      {
        string hID = model.RowsID[i];

        if (hID == "CalledParty")
        {
          model.Columns[i] = Resource.CalledParty_Short;
        }

      }
    }
  }
}
