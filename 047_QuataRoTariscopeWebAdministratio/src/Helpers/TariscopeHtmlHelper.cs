/*
 * Builds HTML table-row markup for tree-grid tables of categories, telephone codes, directory
 * entries and departments, plus small formatting and lookup helpers that views call. Rows get a
 * treegrid-{id} class, and child rows also get treegrid-parent-{id}, which links each child to its
 * parent row. The recursive methods emit a parent row before walking its children depth first, so
 * the order of rows matches the tree. Names, descriptions, codes and GUIDs pass through
 * WebUtility.HtmlEncode before insertion, while IDs, dates and resource strings are inserted as
 * they are.
 */
using System;
using System.Collections.Generic;
using System.Net;
using Microsoft.AspNetCore.Html;
using Microsoft.AspNetCore.Mvc.Rendering;


using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.LDAP;
using QuataRo.Tariscope.WebAdministration.LDAP.Models;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{

    public static class TariscopeHtmlHelper
    {
        /// <summary>
        /// Wraps the given string unchanged as markup, and a null string yields empty markup.
        /// </summary>
        public static HtmlString DrawMenuItem(this IHtmlHelper a, string Code)
        {
            return new HtmlString(Code ?? "");
        }

        public static HtmlString DrawCategoryTree(this IHtmlHelper html, List<Category> cats)
        {
            // Rows are built by string concatenation and returned as one HtmlString, so Razor
            // writes them without encoding them again.
            string r = "";
            foreach (Category c in cats)
            {
                // A category with a ParentID also gets treegrid-parent-{ParentID}, which points at
                // the parent row's treegrid-{ID} class, while a root category carries only its own
                // class.
                if (c.ParentID.HasValue)
                {
                    r += $"<tr class='treegrid-{c.ID} treegrid-parent-{c.ParentID}'>";
                }
                else
                {
                    r += $"<tr class='treegrid-{c.ID}'>";
                }
                r += "<td data-name='Name'>" + WebUtility.HtmlEncode(c.Name) + "</td>";
                r += "<td data-name='Description'>" + WebUtility.HtmlEncode(c.Description) + "</td>";
                r += $"<td data-name='ID'>{c.ID}</td></tr>";
                // Recursion stops at a null or empty Categories list. For example, root 1 with
                // child 5 gives the row treegrid-1 and then the row treegrid-5 treegrid-parent-1.
                if (c.Categories != null && c.Categories.Count > 0)
                {
                    // .Value takes the raw string out of the nested HtmlString, so it can be
                    // appended to this level's rows.
                    r += DrawCategoryTree(html, c.Categories).Value;
                }
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawTelephoneCodeNonTree(this IHtmlHelper a, List<TelephoneCodeInfo> codes)
        {
            string r = "";
            foreach (var code in codes)
            {
                r += $"<tr data-id='{code.ID}'>";
                r += "<td data-name='Name'><span data-n='1'>" + WebUtility.HtmlEncode(code.Name) + "</span></td>";
                // Only one leading zero is dropped, so "0495" becomes "495" and "00" becomes "0".
                r += "<td data-name='Code'>" + WebUtility.HtmlEncode(code.Code.StartsWith("0") ? code.Code.Substring(1) : code.Code) + "</td>";
                // ToShortDateString formats the date in the current thread culture.
                r += "<td data-name='FromDate'>" + code.FromDate.ToShortDateString() + "</td>";
                r += "<td data-name='ToDate'>" + code.ToDate.ToShortDateString() + "</td>";
                r += $"<td data-name='ID'>{code.ID}</td>";
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawTelephoneCodeNonTreePlusTarif(this IHtmlHelper a, List<TelephoneCodeInfo> codes)
        {
            string r = "";
            // Both placeholder spans are built once per call and reused in every row.
            string n = "<span class='mutedText'>" + Resources.Resource.NotInstalledTariff + "</span>";
            string o = "<span class='mutedText'>" + Resources.Resource.NotOverride + "</span>";
            foreach (var code in codes)
            {
                r += $"<tr data-id='{code.ID}'>";
                r += "<td data-name='Name'>" + WebUtility.HtmlEncode(code.Name) + "</td>";
                r += "<td data-name='Code'>" + WebUtility.HtmlEncode(code.Code.StartsWith("0") ? code.Code.Substring(1) : code.Code) + "</td>";
                // A code with no tariff gets one cell spanning three columns, in place of the
                // Tariff, Category and CallType cells, so the row keeps the same width.
                if (code.RateName == null)
                {
                    r += "<td colspan='3'>" + n + "</td>";
                }
                else
                {
                    r += "<td data-name='Tariff'>" + (code.RateName != null ? WebUtility.HtmlEncode(code.RateName) : n) + "</td>";
                    // A null category or the literal "-" shows the NotOverride placeholder.
                    r += "<td data-name='Category'>" + (code.CategoryName == null ? o : (code.CategoryName == "-" ? o : WebUtility.HtmlEncode(code.CategoryName))) + "</td>";
                    // A null category shows NotInstalledTariff, and a CallType of -1 shows
                    // NotOverride. Any other value is turned into text by
                    // LocalizationHelper.ToCallTypeString, with false passed as its second
                    // argument.
                    r += "<td data-name='CallType'>" + (code.CategoryName == null ? n : (code.CallType == -1 ? o : LocalizationHelper.ToCallTypeString(code.CallType, false))) + "</td>";
                }
                r += $"<td data-name='ID' hidden>{code.ID}</td></tr>";
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawTelephoneCodeTree(this IHtmlHelper a, List<TelephoneCodeInfo> codes)
        {
            string r = "";
            foreach (var code in codes)
            {
                // Each code gets a parent row marked loaded='false', followed by a placeholder
                // child row with id 0 that shows the Loading text. The real children are not drawn
                // here.
                r += $"<tr data-id='{code.ID}' loaded='false' class='treegrid-{code.ID}'>";
                r += $"<td data-name='Name'><strong data-id='{code.ID}'>{WebUtility.HtmlEncode(code.Name)}</strong></td>";
                r += "<td colspan='4'></td></tr>";
                r += $"<tr data-id='0' class='treegrid-0 treegrid-parent-{code.ID}'><td class='emptyRow' colspan='5'>{Resources.Resource.Loading}</td></tr>";
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawTelephoneCodeTreePlusTarif(this IHtmlHelper a, List<TelephoneCodeInfo> codes)
        {
            string r = "";
            foreach (var code in codes)
            {
                r += $"<tr data-id='{code.ID}' loaded='false' class='treegrid-{code.ID}'>";
                r += $"<td data-name='Name'><strong data-id='{code.ID}'>{WebUtility.HtmlEncode(code.Name)}</strong></td>";
                r += "<td colspan='4'></td>";
                r += $"<td data-name='ID' hidden>{code.ID}</td></tr>";
                // The placeholder spans six columns here, against five in DrawTelephoneCodeTree,
                // because of the extra hidden ID cell.
                r += $"<tr data-id='0' class='treegrid-0 treegrid-parent-{code.ID}'><td class='emptyRow' colspan='6'>{Resources.Resource.Loading}</td></tr>";
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawLDAPTree(this IHtmlHelper html, List<DirectoryEntryLowModel> entries, int ParentID)
        {
            string r = "";
            foreach (DirectoryEntryLowModel dir in entries)
            {
                // A ParentID of 0 marks the top level. Each recursive call passes dir.ID, so a
                // child row points at the row of the entry above it.
                if (ParentID != 0)
                {
                    r += $"<tr class='treegrid-{dir.ID} treegrid-parent-{ParentID}' guid='{WebUtility.HtmlEncode(dir.GUID)}'>";
                }
                else
                {
                    r += $"<tr class='treegrid-{dir.ID}' guid='{WebUtility.HtmlEncode(dir.GUID)}'>";
                }
                // The name cell holds a toggle switch that carries the entry's GUID and its
                // Selected state.
                r += "<td data-name='Name'>" + GetCheckBox(dir.GUID, dir.Name, dir.Selected) + "</td>";
                r += "<td data-name='GUID' hidden>" + WebUtility.HtmlEncode(dir.GUID) + "</td></tr>";
                if (dir.Children != null && dir.Children.Count > 0)
                {
                    r += DrawLDAPTree(html, dir.Children, dir.ID).Value;
                }
            }
            return new HtmlString(r);
        }

        public static HtmlString DrawLDAPDepartmentTree(this IHtmlHelper a, List<NodeLowModel> nodes, int departId, bool editing)
        {
            string r = "";
            // Node rows get numbers 1, 2, 3 and so on from their position in the list, not from
            // their own IDs, and their departments are nested under that number.
            int current = 1;
            foreach (NodeLowModel node in nodes)
            {
                if (editing)
                {
                    // In editing mode, the selected class is added when the node's counter equals
                    // departId. Department rows are compared with departId by their own dep.ID.
                    if (current == departId)
                    {
                        r += $"<tr class='treegrid-{current} selected' d='yes'><td><strong>{WebUtility.HtmlEncode(node.Name)}</strong></td><td hidden></td></tr>";
                    }
                    else
                    {
                        r += $"<tr class='treegrid-{current}' d='yes'><td><strong>{WebUtility.HtmlEncode(node.Name)}</strong></td><td hidden></td></tr>";
                    }
                }
                else
                {
                    r += $"<tr class='treegrid-{current}' d='yes'><td><strong>{WebUtility.HtmlEncode(node.Name)}</strong></td><td hidden></td></tr>";
                }
                r += GetDepartments(node.Children, current, departId, editing);
                current++;
            }
            return new HtmlString(r);
        }

        /// <summary>
        /// Walks the department tree depth first. Each department row names parentId as its parent,
        /// and its children are drawn with dep.ID as their parent. A null list gives an empty
        /// string.
        /// </summary>
        private static string GetDepartments(List<DepartmentLowModel> deps, int parentId, int departId, bool editing)
        {
            string r = "";
            if (deps != null)
            {
                foreach (DepartmentLowModel dep in deps)
                {
                    if (editing)
                    {
                        if (dep.ID == departId)
                        {
                            r += $"<tr class='treegrid-{dep.ID} treegrid-parent-{parentId} selected'><td data-name=\"Name\">{WebUtility.HtmlEncode(dep.Name)}</td>" +
                                $"<td data-name=\"ID\" hidden>{dep.ID}</td></tr>";
                        }
                        else
                        {
                            r += $"<tr class='treegrid-{dep.ID} treegrid-parent-{parentId}'><td data-name=\"Name\">{WebUtility.HtmlEncode(dep.Name)}</td>" +
                             $"<td data-name=\"ID\" hidden>{dep.ID}</td></tr>";
                        }
                    }
                    else
                    {
                        r += $"<tr class='treegrid-{dep.ID} treegrid-parent-{parentId}'><td data-name=\"Name\">{WebUtility.HtmlEncode(dep.Name)}</td>" +
                            $"<td data-name=\"ID\" hidden>{dep.ID}</td></tr>";
                    }
                    r += GetDepartments(dep.Children, dep.ID, departId, editing);
                }
            }
            return r;
        }

        private static string GetCheckBox(string uid, string title, bool c)
        {
            // Both values are encoded before being placed in attributes and text.
            uid = WebUtility.HtmlEncode(uid);
            title = WebUtility.HtmlEncode(title);
            // The label's for="checkbox_{uid}" matches the hidden input's id, so clicking the
            // label toggles the checkbox. The checked attribute is present only when c is true.
            return $"<div class=\"button-group inline\" style=\"display: inline-flex; vertical-align: middle; margin-left: 5px;\">" +
$"<input class=\"CB\" type=\"checkbox\" hidden=\"hidden\" id=\"checkbox_{uid}\" guid=\"{uid}\" {(c ? "checked" : "")}>" +
$"<label class=\"switch\" for=\"checkbox_{uid}\" style=\"margin-bottom: 1px;\"></label>" +
              $"<span style=\"margin-left:5px;\">{title}</span></div>";
        }

        public static string GetDateWithoutTime(DateTime? DT)
        {
            // A missing date renders as an empty string. Any other date goes to the non-nullable
            // overload.
            if (!DT.HasValue)
            {
                return string.Empty;
            }

            return GetDateWithoutTime(DT.Value);
        }

        public static string GetDateWithoutTime(DateTime DT)
        {
            // Dates in year 1900 or 3000 render as empty. Every other date renders as a short date
            // in the current culture.
            if (DT.Year == 1900)
            {
                return string.Empty;
            }

            if (DT.Year == 3000)
            {
                return string.Empty;
            }

            return DT.ToShortDateString();
        }

        /// <summary>
        /// Providers is dynamic, so ContainsKey and the indexer are resolved at runtime. An ID that
        /// is not found returns an empty string.
        /// </summary>
        public static string GetProvider(dynamic Providers, int ID)
        {
            if (Providers.ContainsKey(ID))
            {
                return Providers[ID];
            }

            return "";
        }

        public static string GetPBXs(int? ID, dynamic PBXs)
        {
            // A null ID, or one missing from PBXs, returns the NotSpecified resource text.
            if (ID.HasValue && PBXs.ContainsKey(ID.Value))
            {
                return PBXs[ID.Value];
            }
            return Resources.Resource.NotSpecified;
        }
    }
}
