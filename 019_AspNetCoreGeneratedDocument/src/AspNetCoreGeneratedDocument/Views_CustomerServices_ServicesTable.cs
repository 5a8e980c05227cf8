/*
 * Renders a responsive, bordered HTML table of customer services from a list of
 * CustomerServiceModel items, followed by a notice when the list is empty. Each of the nine
 * columns takes a visibility attribute from BoolToHidden applied to a ViewBag.columnArray flag,
 * and header and body cells of the same column read the same flag, so hiding works per column.
 * Header cells add localized text and a sort mark built from ViewBag.SortColName and
 * ViewBag.SortDir. Body rows format tariff, fee, period and active status per item before writing
 * them. The ViewBag must carry columnArray with entries 0 through 8 and the sort values before
 * rendering starts.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Dynamic;
    using System.Linq;
    using System.Security.Claims;
    using System.Text;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Html;
    using Microsoft.AspNetCore.Identity;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.Data.SqlClient;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.AI.Engine;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.LDAP;
    using QuataRo.Tariscope.WebAdministration.License;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.Mailer;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.Resources;
    using QuataRo.Tariscope.WebAdministration.Services;
    using QuataRo.Tariscope.WebAdministration.Settings;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    using QuataRo.Tariscope.WebAdministration.TCX.Integration;
    
    #line default
    #line hidden
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"5e6f75cb32557b8e96edf46dae08859da5de023579cf74383531f6b132b68453", @"/Views/CustomerServices/ServicesTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_CustomerServices_ServicesTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<System.Collections.Generic.List<QuataRo.Tariscope.WebAdministration.Models.CustomerServiceModel>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Builds the whole markup in one sequential pass: literals are written raw, while Write
        /// calls on model values pass through the page's HTML encoding. The method contains no
        /// await, which is why warning 1998 is suppressed around it.
        /// </summary>
        public override async Task ExecuteAsync()
        {
            // The inline autoService style makes rows of automatic services italic. Rows receive
            // that class in the loop below, together with text-muted.
            WriteLiteral("\r\n<style>\r\n    .autoService {\r\n        font-style: italic;\r\n    }\r\n</style>\r\n\r\n<div class=\"tabl" +
            "e-responsive\">\r\n    <table id=\"tariscope-services\" class=\"table tableSM table-bo" +
            "rdered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th" +
            " data-thname=\"ID\" ");
#nullable restore
#line 15 "/Views/CustomerServices/ServicesTable.cshtml"
// Each header cell takes its visibility from the flag at the same columnArray index as the
// matching body cell, so a column is shown or hidden as a whole.
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 15 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                   Write(Resource.CustomerServicesTableID);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 15 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                                 // The key passed to AddSortMark is the same string
                                                                                                                 // as data-thname, so the helper can compare it with
                                                                                                                 // ViewBag.SortColName and pick the direction from
                                                                                                                 // ViewBag.SortDir to mark only the currently sorted
                                                                                                                 // column.
                                                                                                                 Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Name\" ");
#nullable restore
#line 16 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 16 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                 Write(Resource.CustomerServicesTableName);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 16 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                        Write(TariscopeSortHelper.AddSortMark(Html, "Name", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Description\" ");
#nullable restore
#line 17 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 17 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                        Write(Resource.CustomerServicesTableDescription);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 17 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                                       Write(TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\" ");
#nullable restore
#line 18 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 18 "/Views/CustomerServices/ServicesTable.cshtml"
                                                               Write(Resource.CustomerServicesTableCode);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 18 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                     Write(TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Period\" ");
#nullable restore
#line 19 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 19 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                Write(Resource.CustomerServicesTablePeriod);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 19 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                       Write(TariscopeSortHelper.AddSortMark(Html, "Period", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"TarifName\" ");
#nullable restore
#line 20 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 20 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                    Write(Resource.CustomerServicesTableTarif);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 20 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                            Write(TariscopeSortHelper.AddSortMark(Html, "TarifName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"FeeAmount\" ");
#nullable restore
#line 21 "/Views/CustomerServices/ServicesTable.cshtml"
// The fee column reads flag 7, while the currency column after it reads flag 6. The flag indexes
// therefore do not follow the visual column order, and the body cells for FeeAmount and
// CurrencyName use the same 7 and 6.
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 21 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                   Write(Resource.CustomerServicesTableFee);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 21 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                        Write(TariscopeSortHelper.AddSortMark(Html, "FeeAmount", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"CurrencyName\" ");
#nullable restore
#line 22 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 22 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                       Write(Resource.CustomerServicesTableCurr);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 22 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                              Write(TariscopeSortHelper.AddSortMark(Html, "CurrencyName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"IsActive\" ");
#nullable restore
#line 23 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 23 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                   Write(Resource.CustomerServicesTableActive);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 23 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                                                         Write(TariscopeSortHelper.AddSortMark(Html, "IsActive", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // The body rows are written inside tbody even when the model has no items, so the
            // header row is always rendered.
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 26 "/Views/CustomerServices/ServicesTable.cshtml"
             // Model must be a non-null list, since foreach over null throws. The rows follow the
             // list's order, and no sorting is done here.
             foreach (var item in Model)
            {
                // A tariff name of "-" is shown as the localized fixed-price label; any other name
                // is shown as it stands.
                var tarifName = item.TarifName == "-" ? Resource.CustomerServicesFixPrice : item.TarifName;
                // The casts compare the underlying integer values, so only items whose Period
                // equals CustomerServicesPeriod.Auto get the muted italic class; all others get an
                // empty class value.
                var pClass = (int)item.Period == (int)CustomerServicesPeriod.Auto ? "autoService text-muted" : string.Empty;
                // Converts the boolean into the localized yes or no text shown in the IsActive
                // column.
                var active = item.IsActive ? Resource.CustomerServicesActiveYes : Resource.CustomerServicesActiveNo;
                // A fee is shown only for fixed-price items. For example, FeeAmount 12.50 with
                // TarifName "-" yields "12.50", formatted by decimal.ToString in the current
                // culture. The same amount with TarifName "Basic" yields an empty string, and
                // FeeAmount -1 always yields an empty string, whatever the tariff.
                var feeAmount = item.FeeAmount == decimal.MinusOne ? string.Empty : (item.TarifName != "-") ? string.Empty : item.FeeAmount.ToString();

#line default
#line hidden
#nullable disable
            WriteLiteral("                <tr");
            // Opens the row's class attribute; its value comes from pClass computed above.
            BeginWriteAttribute("class", " class=\"", 3112, "\"", 3128, 1);
#nullable restore
#line 32 "/Views/CustomerServices/ServicesTable.cshtml"
// The final false argument marks pClass as an unencoded literal value. That only holds because
// pClass is one of two fixed strings chosen in code.
WriteAttributeValue("", 3120, pClass, 3120, 8, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(">\r\n                    <td data-name=\"ID\" ");
#nullable restore
#line 33 "/Views/CustomerServices/ServicesTable.cshtml"
// Body cells reuse the header's flag indexes, so any change to a header's index must be matched
// here or header and data cells will be misaligned when columns are hidden.
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 33 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                 // Item values such as ID, Name, Description and Code
                                                                 // go through Write, which HTML-encodes them before
                                                                 // output.
                                                                 Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Name\" ");
#nullable restore
#line 34 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 34 "/Views/CustomerServices/ServicesTable.cshtml"
                                                               Write(item.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Description\" ");
#nullable restore
#line 35 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 35 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                        Write(item.Description);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Code\" ");
#nullable restore
#line 36 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 36 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                 Write(item.Code);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Period\" ");
#nullable restore
#line 37 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 42 "/Views/CustomerServices/ServicesTable.cshtml"
                   // Builds a resource key from the enum member name, for example
                   // "CustomerServicePeriod_Auto" for the automatic period, and looks it up in
                   // Resource.Culture. ResourceManager.GetString returns null for a missing key,
                   // and writing null outputs nothing, so an enum member without a resource gives
                   // an empty cell.
                   Write(Resource.ResourceManager.GetString(string.Format("CustomerServicePeriod_{0}", item.Period.ToString()), Resource.Culture));

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"TarifName\" ");
#nullable restore
#line 43 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 43 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                    // Writes the tariff name already replaced by the
                                                                    // fixed-price label when it was "-".
                                                                    Write(tarifName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"FeeAmount\" ");
#nullable restore
#line 44 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 44 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                   // Writes the fee string prepared above, which is
                                                                   // empty for tariff-based items and for the -1
                                                                   // amount.
                                                                   Write(feeAmount);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"CurrencyName\" ");
#nullable restore
#line 45 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 45 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                       Write(item.CurrencyName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"IsActive\" ");
#nullable restore
#line 46 "/Views/CustomerServices/ServicesTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 46 "/Views/CustomerServices/ServicesTable.cshtml"
                                                                   Write(active);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                </tr>\r\n");
#nullable restore
#line 48 "/Views/CustomerServices/ServicesTable.cshtml"
            }

#line default
#line hidden
#nullable disable
            // The table is closed before the empty check, so an empty list renders a header-only
            // table followed by the notice.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 52 "/Views/CustomerServices/ServicesTable.cshtml"
 // Count() on the list counts the items, and zero items is the only case that adds the empty-list
 // notice.
 if (Model.Count() == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 54 "/Views/CustomerServices/ServicesTable.cshtml"
                                                  // Resource.WellEmpty is the localized message shown
                                                  // inside the centered well when there are no
                                                  // services.
                                                  Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 55 "/Views/CustomerServices/ServicesTable.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
