/*
 * Renders a list of provider rate models as an HTML table with a header row, one body row per
 * model, and a notice below the table when the list is empty. ExecuteAsync writes markup and
 * values strictly in order. Each optional column's header and cells read the same
 * ViewBag.columnArray index through BoolToHidden, so they show or hide together. Headers get a
 * sort mark from TariscopeSortHelper using ViewBag.SortColName and SortDir. Currency and rate
 * plane names are looked up in ViewBag collections by ids taken from each model, so the controller
 * must fill ViewBag before rendering.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
using Microsoft.AspNetCore.Mvc.ModelBinding;
using QuataRo.Tariscope.WebAdministration;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using Microsoft.AspNetCore.Html;

    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"86d3abd52a724765f53bfdafcc0b2f29fb57e2fc18670bf36a47e56f70bcef06", @"/Views/ProviderRates/ProviderRatesTable.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_ProviderRates_ProviderRatesTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<System.Collections.Generic.List<QuataRo.Tariscope.WebAdministration.Models.ProviderRateModel>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// The body contains no await, so it runs synchronously and returns a completed task once
        /// all output is written.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // The hidden "#" header matches the hidden SettingsID cell that opens each body row,
            // which keeps header and cell positions aligned. The Description header has no
            // BoolToHidden call, so it always shows, and the optional columns start at columnArray
            // index 1.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tableWithRates\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th hidden>#</th>\r\n                <th data-thname=\"Description\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableDescription);
            WriteLiteral(" ");
            // ViewBag is dynamic, so this call is bound at runtime. AddSortMark receives the same
            // key as the data-thname attribute, plus the current sort column and direction, and
            // decides which mark, if any, to place after the label.
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"ID\" ");
            // Whatever text BoolToHidden returns goes inside the opening th tag. Each row's
            // matching td uses the same index, so for example columnArray[3] controls both the
            // CategoryID header and every CategoryID cell.
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ID);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRate);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"CategoryID\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableCurName);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "CategoryID", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"CallType\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRateDate);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "CallType", ViewBag.SortColName, ViewBag.SortDir));
            // The data-thname keys and sort keys are fixed strings that differ from the labels
            // shown. Here the "Latitude" key heads the column labelled with the rounding text, and
            // its cells are filled from Settings.RoundTo. Keep key, label and cell source in step
            // when editing a column.
            WriteLiteral("</th>\r\n                <th data-thname=\"Latitude\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRounding);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Latitude", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Longitude\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableRoundingCost);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Longitude", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Distance\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableProviderID);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Distance", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Rate\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTablePlane);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Rate", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"FromDate\" ");
            Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));
            WriteLiteral(">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesTableCText);
            WriteLiteral(" ");
            Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "FromDate", ViewBag.SortColName, ViewBag.SortDir));
            // This literal closes the header and opens tbody, so rows written by the loop fall
            // inside the body.
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
            // A null Model makes this foreach throw a NullReferenceException. An empty list writes
            // no rows and leaves tbody empty.
            foreach (var item in Model)
            {
                WriteLiteral("                <tr>\r\n                    <td data-name=\"SettingsID\" hidden>");
                // Every item must have a non-null Settings, because this line and several cells
                // below dereference it.
                Write(item.Settings.ID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Description\"><span id=\"descSpan\" style=\"padding: 0;\">");
                // Write HTML-encodes plain values, so markup characters in the description appear
                // as text and are not parsed as HTML.
                Write(item.Description);
                WriteLiteral("</span></td>\r\n                    <td data-name=\"ID\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
                WriteLiteral(">");
                Write(item.ID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Code\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
                WriteLiteral(">");
                // Each data-name value in the body matches a data-thname value in the header. This
                // cell is keyed "Code", but it shows Settings.Rate under the rate label.
                Write(item.Settings.Rate);
                WriteLiteral("</td>\r\n                    <td data-name=\"CategoryID\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
                WriteLiteral(">");
                // The currency cell holds the display text stored in ViewBag.Currencies under
                // CurrencyID, not the raw id. The lookup is resolved dynamically, so the key must
                // be present in whatever collection the controller supplied.
                Write(ViewBag.Currencies[item.Settings.CurrencyID]);
                WriteLiteral("</td>\r\n                    <td data-name=\"CallType\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
                WriteLiteral(">");
                Write(item.Settings.RecDate);
                WriteLiteral("</td>\r\n                    <td data-name=\"Latitude\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
                WriteLiteral(">");
                Write(item.Settings.RoundTo);
                WriteLiteral("</td>\r\n                    <td data-name=\"Longitude\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));
                WriteLiteral(">");
                Write(item.Settings.RoundCostTo);
                WriteLiteral("</td>\r\n                    <td data-name=\"Distance\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));
                WriteLiteral(">");
                // This cell is keyed "Distance" but shows the raw ProviderID value, under the
                // provider id label.
                Write(item.ProviderID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Rate\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));
                WriteLiteral(">");
                // The rate plane name comes from ViewBag.RatePlanes, indexed by the item's
                // RatePlaneID, the same way currencies are resolved above.
                Write(ViewBag.RatePlanes[item.RatePlaneID]);
                WriteLiteral("</td>\r\n                    <td data-name=\"FromDate\" ");
                Write(QuataRo.Tariscope.WebAdministration.Managers.CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));
                WriteLiteral(">");
                // The last cell, keyed "FromDate", shows the account description from Settings and
                // is controlled by columnArray[9].
                Write(item.Settings.AccountDescription);
                WriteLiteral("</td>\r\n                </tr>\r\n");
            }
            // The table is closed before the empty-list check, so an empty list still produces a
            // full header row with an empty body.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 73 "/Views/ProviderRates/ProviderRatesTable.cshtml"
  
    // Model.Count is only checked after the loop, so the notice is added below the table rather
    // than replacing it. With three models, no notice appears; with zero, one appears.
    if (Model.Count == 0)
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
            // The empty-state message is localized text from the resource class, written through
            // Write so it is encoded like the other values.
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 77 "/Views/ProviderRates/ProviderRatesTable.cshtml"
    }

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
