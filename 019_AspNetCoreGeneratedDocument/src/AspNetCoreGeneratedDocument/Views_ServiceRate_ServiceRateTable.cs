/*
 * Renders the provider-rate list as an HTML table whose header and body columns are built in the
 * same fixed order, so each header cell's data-thname matches the data-name of the cells under it.
 * Whether columns 1 to 8 are hidden comes from ViewBag.columnArray, which is read for each header
 * cell and again for every row. The current sort column and direction come from
 * ViewBag.SortColName and ViewBag.SortDir. Currency and rate-plan names are looked up per row in
 * ViewBag.Currencies and ViewBag.RatePlanes, so the caller must fill all these ViewBag entries
 * before the page runs.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument {
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.Razor;
    
    #line default
    #line hidden
    #line 1 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;
    
    #line default
    #line hidden
    #line 2 "/Views/ServiceRate/ServiceRateTable.cshtml"
    
    #line default
    #line hidden
    #line 3 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;
    
    #line default
    #line hidden
    #line 4 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Helpers;
    
    #line default
    #line hidden
    #line 5 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;
    
    #line default
    #line hidden
    #line 6 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.Common;
    
    #line default
    #line hidden
    #line 7 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration;
    
    #line default
    #line hidden
    #line 8 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Dashboard;
    
    #line default
    #line hidden
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"b197c388c565795b5d940b9a56bfe09e1da2ef42f8d9abcd1a5c3c871d016aae", @"/Views/ServiceRate/ServiceRateTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    
    internal sealed partial class Views_ServiceRate_ServiceRateTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.ProviderRateModel>>
    {
        /// <summary>
        /// Writes the markup straight to the page output in document order, so the sequence of
        /// WriteLiteral and Write calls is exactly the order of the resulting HTML.
        /// </summary>
        public async override System.Threading.Tasks.Task ExecuteAsync()
        {
            // The first header cell is always hidden and has no label or sort mark. It sits above
            // each row's hidden SettingsID cell and keeps the header and body column counts equal.
            // Description gets no visibility attribute, so it always shows.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tableWithRates\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th hidden>#</th>\r\n                <th data-thname=\"Description\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableDescription);
            WriteLiteral(" ");
            // Each header passes the helper the same key string it uses as its data-thname, plus
            // the current sort column and direction.
            Write(TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"ID\" ");
            // BoolToHidden's result is written inside the opening th tag, so it acts as an
            // attribute of the cell. columnArray is read at indices 1 to 8 in column order, and
            // index 0 is never read in this page.
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ID);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRate);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"CategoryID\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableCurName);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "CategoryID", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"CallType\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRateDate);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "CallType", ViewBag.SortColName, ViewBag.SortDir));
            // Keys are positional tags that don't describe the data. Latitude holds
            // Settings.RoundTo, Longitude holds RoundCostTo, Code holds Rate, CategoryID holds the
            // currency, CallType holds RecDate, Rate holds the rate plan and FromDate holds
            // AccountDescription.
            WriteLiteral("</th>\r\n                <th data-thname=\"Latitude\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRounding);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Latitude", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Longitude\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRoundingCost);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Longitude", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Rate\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTablePlane);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Rate", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"FromDate\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableCText);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "FromDate", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
            // Rows are written in the order the caller supplies; this page only shows the sort
            // mark and never reorders. A null Model throws here, and an empty list writes no rows.
            foreach (var item in Model)
            {
                // Every row reads through item.Settings, so a row whose Settings is null fails on
                // the next line.
                WriteLiteral("                <tr>\r\n                    <td data-name=\"SettingsID\" hidden>");
                Write(item.Settings.ID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Description\"><span id=\"descSpan\" style=\"padding: 0;\">");
                Write(item.Description);
                WriteLiteral("</span></td>\r\n                    <td data-name=\"ID\" ");
                // Uses the same columnArray index as the matching header, so a column hidden in
                // the header is hidden in every row too.
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
                WriteLiteral(">");
                Write(item.ID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Code\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
                WriteLiteral(">");
                Write(item.Settings.Rate);
                WriteLiteral("</td>\r\n                    <td data-name=\"CategoryID\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
                WriteLiteral(">");
                // Indexes the dynamic ViewBag.Currencies by the row's CurrencyID. What happens for
                // an id with no entry depends on the collection the caller stored there.
                Write(ViewBag.Currencies[item.Settings.CurrencyID]);
                WriteLiteral("</td>\r\n                    <td data-name=\"CallType\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
                WriteLiteral(">");
                Write(item.Settings.RecDate);
                WriteLiteral("</td>\r\n                    <td data-name=\"Latitude\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
                WriteLiteral(">");
                Write(item.Settings.RoundTo);
                WriteLiteral("</td>\r\n                    <td data-name=\"Longitude\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));
                WriteLiteral(">");
                Write(item.Settings.RoundCostTo);
                WriteLiteral("</td>\r\n                    <td data-name=\"Rate\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));
                WriteLiteral(">");
                // The rate-plan key comes from item.RatePlaneID on the row itself, not from
                // Settings like the other row values.
                Write(ViewBag.RatePlanes[item.RatePlaneID]);
                WriteLiteral("</td>\r\n                    <td data-name=\"FromDate\" ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));
                WriteLiteral(">");
                Write(item.Settings.AccountDescription);
                WriteLiteral("</td>\r\n                </tr>\r\n");
            }
            // The table is closed before the empty check, so with zero rows the header row still
            // renders above the notice.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
            // For example, a model with 0 items gives the header-only table followed by a line
            // break and the WellEmpty message. A model with 1 or more items skips this block.
            if (Model.Count == 0)
            {
                WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);
                WriteLiteral("</div></div>\r\n");
            }
        }
    }
}
#pragma warning restore 1591
