/*
 * Renders a list of restricted subscribers as a ten-column HTML table. It writes a header row with
 * a sort mark for every column, then one body row per RestrictedObject in Model, then a notice
 * when the list is empty. ViewBag supplies the shared state. SortColName and SortDir go to
 * TariscopeSortHelper.AddSortMark for each header. The columnArray flags go through
 * CustomerServicesManager.BoolToHidden, and the result is placed inside every header and cell tag
 * except ID. The order of the write calls is the order of the markup, so moving a call moves its
 * text in the output.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
#nullable restore
#line 1 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
using QuataRo.Tariscope.WebAdministration.Resources;

#line default
#line hidden
#nullable disable
    using Microsoft.AspNetCore.Razor;
#nullable restore
#line 3 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
using Microsoft.AspNetCore.Http;

#line default
#line hidden
#nullable disable

#nullable restore
#line 5 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
using QuataRo.Tariscope.WebAdministration.Helpers;

#line default
#line hidden
#nullable disable

#nullable restore
#line 6 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
#nullable disable

#nullable restore
#line 8 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
using QuataRo.Tariscope.DAL;

#line default
#line hidden
#nullable disable

#nullable restore
#line 2 "C:\Users\builduser\Downloads\tariscope_web-master\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
    /// <summary>
    /// These SHA-256 checksums identify the view source and the shared imports file that this class
    /// was built from.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"85663edbaaf9620be09950fa2c06b1e7cf0cfd645dde928d4910faf59a29ac1a", @"/Views/Subscribers/Tables/RestrictedSubscribersTable.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_Subscribers_Tables_RestrictedSubscribersTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<System.Collections.Generic.List<QuataRo.Tariscope.DAL.RestrictedObject>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// The method is declared async but awaits nothing, which is why warning 1998 is turned off
        /// around it. Every write here is synchronous.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // The ID column reads no columnArray entry, so it can never be hidden. Index 0 of
            // columnArray is never read anywhere in this view; the hideable columns use 1 through
            // 9 in header order.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"resAbTable\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th data-thname=\"ID\">");
#nullable restore
#line 23 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                // Write HTML-encodes plain strings. Resource text and list values
                                // are therefore shown as text rather than parsed as markup.
                                Write(Resource.ID);

#line default
#line hidden
#nullable disable
            // This single space separates the header label from the sort mark that follows it in
            // the same th element. The same separator is written before every sort mark in the
            // header row.
            WriteLiteral(" ");
#nullable restore
#line 23 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                               // The sort key passed here ("ID") matches the
                                                               // data-thname value on this header and the data-name
                                                               // value on the body cells. Keep all three the same
                                                               // when renaming a column, or the sort mark and any
                                                               // script that pairs headers with cells will stop
                                                               // matching.
                                                               Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // This literal closes the ID header and opens the AbonentName header. The opening tag
            // is left open with a trailing space, so whatever BoolToHidden returns lands inside
            // the tag as attribute text, not in the cell.
            WriteLiteral("</th>\r\n                <th data-thname=\"AbonentName\" ");
#nullable restore
#line 24 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                         // The index into columnArray must match the column's
                                         // position. Header cell and body cell of the same column
                                         // read the same index (1 here and at line 330); if the
                                         // two drift apart, a header can be hidden while its cells
                                         // stay visible, and the columns no longer line up.
                                         Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            // The closing '>' must come after the BoolToHidden output. If it came before, that
            // output would become visible header text instead of part of the tag.
            WriteLiteral(">");
#nullable restore
#line 24 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                        // The label comes from the resource class, so its
                                                        // wording follows the resource culture. The sort key
                                                        // and data-thname stay fixed as "AbonentName"
                                                        // whatever the label says.
                                                        Write(Resource.RestrictAbonentName);

#line default
#line hidden
#nullable disable
            // This separator comes before the AbonentName sort mark, as it does for every other
            // header.
            WriteLiteral(" ");
#nullable restore
#line 24 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                                          // Each sortable header passes the current
                                                                                                          // SortColName and SortDir so the helper can decide
                                                                                                          // whether this column is the active sort column.
                                                                                                          Write(TariscopeSortHelper.AddSortMark(Html, "AbonentName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // The DN column opens in the same way as AbonentName: the tag is left open for the
            // hidden flag at columnArray position 2.
            WriteLiteral("</th>\r\n                <th data-thname=\"DN\" ");
#nullable restore
#line 25 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                // ViewBag is dynamic, so a missing columnArray or an element of an
                                // unexpected type is only caught when the page renders. Indexing a
                                // null columnArray throws at that point, not at build time.
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 25 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                // The NumberOrIP label heads the column whose data
                                                // attribute and sort key are both "DN".
                                                Write(Resource.NumberOrIP);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 25 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                         // The sort key "DN" must equal this header's
                                                                         // data-thname and the body cell's data-name, which
                                                                         // is the same rule as for the ID column.
                                                                         Write(TariscopeSortHelper.AddSortMark(Html, "DN", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // The AuxID header takes the third hideable position, index 3, in header order.
            WriteLiteral("</th>\r\n                <th data-thname=\"AuxID\" ");
#nullable restore
#line 26 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                   // The body cell for AuxID reads this same index 3, so both stay
                                   // shown or hidden together.
                                   Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 26 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                   // The label reads RestrictionID while the sort key
                                                   // and data attributes say "AuxID". Renaming the
                                                   // resource changes only the visible text.
                                                   Write(Resource.RestrictionID);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 26 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                              // The AuxID sort mark follows the same contract: the
                                                                              // name passed to AddSortMark is compared with the
                                                                              // current SortColName by the helper.
                                                                              Write(TariscopeSortHelper.AddSortMark(Html, "AuxID", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // CategoryName is hideable position 4. Its header and body cell are both written with
            // index 4.
            WriteLiteral("</th>\r\n                <th data-thname=\"CategoryName\" ");
#nullable restore
#line 27 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                          // The element at index 4 decides the CategoryName column
                                          // for the header. The body cell reads the same element.
                                          Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 27 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                          // The Category label heads the CategoryName column.
                                                          Write(Resource.Category);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 27 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                  // The CategoryName sort key must match the data-name
                                                                                  // "CategoryName" on the body cell.
                                                                                  Write(TariscopeSortHelper.AddSortMark(Html, "CategoryName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // Credit is hideable position 5.
            WriteLiteral("</th>\r\n                <th data-thname=\"Credit\" ");
#nullable restore
#line 28 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                 // Header and body cell of the Credit column both read index 5.
                                 Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 28 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                 // The Credit label comes from the resource class
                                                 // like every other header.
                                                 Write(Resource.Credit);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 28 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                     // This is the sort mark for the Credit column.
                                                                     Write(TariscopeSortHelper.AddSortMark(Html, "Credit", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // Debit is hideable position 6, directly after Credit. Swapping these two columns
            // means swapping both their header and body blocks and their indexes.
            WriteLiteral("</th>\r\n                <th data-thname=\"Debit\" ");
#nullable restore
#line 29 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                // Index 6 controls the Debit header. The body cell for Debit reads
                                // the same index.
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 29 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                // The Debit label comes from the resource class.
                                                Write(Resource.Debit);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 29 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                       // This is the sort mark for the Debit column.
                                                                       Write(TariscopeSortHelper.AddSortMark(Html, "Debit", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // LimitingGroupId is hideable position 7.
            WriteLiteral("</th>\r\n                <th data-thname=\"LimitingGroupId\" ");
#nullable restore
#line 30 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                            // Index 7 controls the LimitingGroupId header. The
                                            // body cell for LimitingGroupId reads the same index.
                                            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 30 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                            // The RestrictGroup label heads the LimitingGroupId
                                                            // column.
                                                            Write(Resource.RestrictGroup);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 30 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                     // This is the sort mark for LimitingGroupId. The key
                                                                                     // matches the property name written in the body
                                                                                     // cell.
                                                                                     Write(TariscopeSortHelper.AddSortMark(Html, "LimitingGroupId", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // LastRestrictDate is hideable position 8.
            WriteLiteral("</th>\r\n                <th data-thname=\"LastRestrictDate\" ");
#nullable restore
#line 31 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                             // Index 8 controls the LastRestrictDate header. The
                                             // body cell for LastRestrictDate reads the same
                                             // index.
                                             Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 31 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                             // The RestrictionDate label heads the
                                                             // LastRestrictDate column.
                                                             Write(Resource.RestrictionDate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 31 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                          // The sort key is the property name
                                                                                          // LastRestrictDate, while the body cell shows only
                                                                                          // the date part of that value.
                                                                                          Write(TariscopeSortHelper.AddSortMark(Html, "LastRestrictDate", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // DepartmentName is the last column and hideable position 9.
            WriteLiteral("</th>\r\n                <th data-thname=\"DepartmentName\" ");
#nullable restore
#line 32 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                          // Index 9 is the highest index this view reads.
                                          // columnArray therefore needs at least ten elements, or
                                          // this index fails at render time before any body row is
                                          // written.
                                          Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 32 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                          // The ADDepartment label heads the DepartmentName
                                                          // column.
                                                          Write(Resource.ADDepartment);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 32 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                  // This is the last sort mark. After it the header
                                                                                  // row has ten th elements: ID plus the nine hideable
                                                                                  // columns.
                                                                                  Write(TariscopeSortHelper.AddSortMark(Html, "DepartmentName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            // This literal closes the header row and the thead and opens the tbody. Every row the
            // loop writes lands inside this tbody until the closing literal after the loop.
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 35 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
             // This loop emits one row per list entry in the order the list already has. No
             // sorting happens here; the ViewBag sort values only decide where the sort mark is
             // placed.
             foreach (var item in Model)

            {

#line default
#line hidden
#nullable disable
            // Each row opens here with its data-status attribute already started. The value
            // written next is closed by the quote at the start of the following literal.
            WriteLiteral("                <tr data-status=\"");
#nullable restore
#line 37 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                           // The row's restriction status is written into a data attribute on the
                           // tr, not into a visible cell, so it is only available to styling or
                           // script that reads data-status.
                           Write(item.RestrictStatus);

#line default
#line hidden
#nullable disable
            // The ID cell has no hidden-flag slot, which matches its header. The ID column
            // therefore shows in every row.
            WriteLiteral("\">\r\n                    <td data-name=\"ID\">");
#nullable restore
#line 38 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                 // The ID column shows ObjectID, while the sort key and data-name
                                 // say "ID". Whatever AddSortMark or client script does with "ID"
                                 // has to map it to this property itself.
                                 Write(item.ObjectID);

#line default
#line hidden
#nullable disable
            // The AbonentName cell is left open for the hidden flag in the same way as its header.
            WriteLiteral("</td>\r\n                    <td data-name=\"AbonentName\" ");
#nullable restore
#line 39 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                         // This uses the same index as the matching header cell at
                                         // line 88. Whatever BoolToHidden returns is written
                                         // between the data-name attribute and the closing '>', so
                                         // it becomes part of the td tag itself and is not shown
                                         // as cell text.
                                         Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            // The closing '>' comes after BoolToHidden, so the flag stays inside the td tag.
            WriteLiteral(">");
#nullable restore
#line 39 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                          // Write of a null value writes nothing, so a row
                                                                                          // whose AbonentName is null gets an empty cell. The
                                                                                          // row keeps all ten cells.
                                                                                          Write(item.AbonentName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"DN\" ");
#nullable restore
#line 40 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                // The DN cell reads index 2, the same as the DN header.
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 40 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                              // The DN value is written as encoded text.
                                                              Write(item.DN);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"AuxID\" ");
#nullable restore
#line 41 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                   // The AuxID cell reads index 3, the same as its header.
                                   Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 41 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                 // AuxID is written through Write, so a null value
                                                                 // gives an empty cell, not an error.
                                                                 Write(item.AuxID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"CategoryName\" ");
#nullable restore
#line 42 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                          // The CategoryName cell reads index 4, the same as its
                                          // header.
                                          Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 42 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                               // This writes the category name. A null name gives
                                                                               // an empty cell.
                                                                               Write(item.CategoryName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Credit\" ");
#nullable restore
#line 43 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                 // The Credit cell reads index 5, the same as its header.
                                 Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 43 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                     // A non-string value is written through its
                                                                     // ToString, so the text format follows the value's
                                                                     // type. For numbers this includes the current
                                                                     // culture's separators.
                                                                     Write(item.Credit);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"Debit\" ");
#nullable restore
#line 44 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                // The Debit cell reads index 6, the same as its header.
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 44 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                       // Debit is formatted in the same way as Credit.
                                                                       Write(item.Debit);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"LimitingGroupId\" ");
#nullable restore
#line 45 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                            // The LimitingGroupId cell reads index 7, the same as
                                            // its header.
                                            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 45 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                     // This cell shows the raw group identifier, not a
                                                                                     // group name, even though the header text reads as a
                                                                                     // restriction group.
                                                                                     Write(item.LimitingGroupId);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"LastRestrictDate\" ");
#nullable restore
#line 46 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                             // The LastRestrictDate cell reads index 8, the same
                                             // as its header.
                                             Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 46 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                          // Only the date part of LastRestrictDate is shown.
                                                                                          // Rows restricted at different times on the same day
                                                                                          // therefore look identical in this column.
                                                                                          Write(TariscopeHtmlHelper.GetDateWithoutTime(item.LastRestrictDate));

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td data-name=\"DepartmentName\" ");
#nullable restore
#line 47 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                          // The DepartmentName cell reads index 9, the last one.
                                          // Each row thus writes ten td elements in header order.
                                          Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 47 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                                                  // A null department name gives an empty cell.
                                                                                  Write(item.DepartmentName);

#line default
#line hidden
#nullable disable
            // This literal closes the row. The loop then continues with the next list entry or
            // ends.
            WriteLiteral("</td>\r\n                </tr>\r\n");
#nullable restore
#line 49 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
            }

#line default
#line hidden
#nullable disable
            // This literal closes the tbody, the table and the responsive wrapper, and it is
            // written whether or not any rows were emitted.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 54 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
 // The table, including its header row, is written before this check, so an empty list shows the
 // column headers with no body rows and then this notice below them. A null Model would already
 // have thrown in the foreach above, before this line is reached.
 if (Model.Count == 0)
{

#line default
#line hidden
#nullable disable
            // The notice goes outside the table-responsive div, after the closing tags, so it sits
            // below the empty table rather than inside it.
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 56 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
                                                     // The WellEmpty resource supplies the text of the
                                                     // empty-list notice. The notice is written only when
                                                     // Model.Count is zero.
                                                     Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            // This literal closes both notice divs opened by the literal above. It stays inside
            // the if block so the tags always pair up.
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 57 "C:\Users\builduser\Downloads\tariscope_web-master\Views\Subscribers\Tables\RestrictedSubscribersTable.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
