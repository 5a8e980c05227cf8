/*
 * Renders a Razor page that turns a list of work orders into an HTML table, and shows an
 * empty-list notice after the table when the list has no items. The header cells take localized
 * titles from the resource class and sort marks from TariscopeSortHelper, which reads the current
 * sort column and direction from ViewBag. Each order becomes one row with a state badge, dates
 * with text shown in place of missing values, a deadline, the responsible user and the performers
 * text. The user is looked up through the injected userManager, and the performers text comes from
 * ViewBag.Performers indexed by the order ID. The caller must therefore set ViewBag.SortColName,
 * ViewBag.SortDir and ViewBag.Performers before the page runs.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using QuataRo.Tariscope.DAL;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Database.Context;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.Resources;

    /// <summary>
    /// Views.WorkOrders.OrdersTable
    /// </summary>
    internal sealed class Views_WorkOrders_OrdersTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<System.Collections.Generic.List<QuataRo.Tariscope.DAL.WorkOrder>>
    {
        /// <summary>
        /// Filled in when the page is created and used once per row to resolve the responsible
        /// person, so a list of N orders makes N awaited lookups.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Identity.UserManager<QuataRo.Tariscope.WebAdministration.Database.Context.TariscopeUser> userManager { get; private set; }
        #line hidden
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        #line hidden
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        #line hidden
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        #line hidden
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        #line hidden
        /// <summary>
        /// Typed to the page's model list and passed to the sort helper for each sortable header
        /// cell.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<System.Collections.Generic.List<QuataRo.Tariscope.DAL.WorkOrder>> Html { get; private set; }
        #pragma warning disable 1998
        /// <summary>
        /// Writes the markup in a fixed order: the header row, one row per order, the closing table
        /// tags, and then the empty-list notice. Each user lookup inside the loop is awaited before
        /// the row goes on, so the rows are written one after another in model order.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // Each header cell's data-thname value matches the data-name of the cell in the same
            // column in every row, so a column can be found by name. The first column is hidden
            // and holds the numeric state.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-orders\" class=\"table tableSM table-bordered table-tariscope table-condensed\">\r\n        <thead class=\"stickyHead\">\r\n            <tr>\r\n                <th data-thname=\"StateCode\" hidden>#</th>\r\n                <th data-thname=\"State\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.State);
            WriteLiteral(" ");
#line 19 "Views\WorkOrders\OrdersTable.cshtml"
             // Passes this column's key together with the current sort column and direction.
             // ViewBag is dynamic, so the call is bound at run time. The key must match the name
             // the caller stores in ViewBag.SortColName for the mark to apply to this column.
             Write(TariscopeSortHelper.AddSortMark(Html, "State", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"ID\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ID);
            WriteLiteral(" ");
#line 20 "Views\WorkOrders\OrdersTable.cshtml"
           Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"Title\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TableJobsName);
            WriteLiteral(" ");
#line 21 "Views\WorkOrders\OrdersTable.cshtml"
                   Write(TariscopeSortHelper.AddSortMark(Html, "Title", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Code);
            WriteLiteral(" ");
#line 22 "Views\WorkOrders\OrdersTable.cshtml"
                  Write(TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"RecDate\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.RecDate);
            WriteLiteral(" ");
#line 23 "Views\WorkOrders\OrdersTable.cshtml"
                     Write(TariscopeSortHelper.AddSortMark(Html, "RecDate", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"StartWork\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.StartDate);
            WriteLiteral(" ");
#line 24 "Views\WorkOrders\OrdersTable.cshtml"
                     Write(TariscopeSortHelper.AddSortMark(Html, "StartWork", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"EndWork\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EndDate);
            WriteLiteral(" ");
#line 25 "Views\WorkOrders\OrdersTable.cshtml"
                   Write(TariscopeSortHelper.AddSortMark(Html, "EndWork", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"Deadline\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Deadline);
            WriteLiteral(" ");
#line 26 "Views\WorkOrders\OrdersTable.cshtml"
                   Write(TariscopeSortHelper.AddSortMark(Html, "Deadline", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-thname=\"ResponsiblePerson\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ResponsiblePerson);
            WriteLiteral("  ");
#line 27 "Views\WorkOrders\OrdersTable.cshtml"
                              Write(TariscopeSortHelper.AddSortMark(Html, "ResponsiblePerson", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
            // The Performers column has no data-thname and no sort mark, unlike every column
            // before it.
            WriteLiteral("</th>\r\n                <th>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Performers);
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#line 31 "Views\WorkOrders\OrdersTable.cshtml"
             // Each order gives one table row, and its ID is repeated in the row's data-order
             // attribute.
             foreach (var item in Model)
            {
                WriteLiteral("                <tr data-order=\"");
                Write(item.ID);
                WriteLiteral("\">\r\n                    <td data-name=\"StateCode\" hidden>");
                // Casting the state to int puts the enum's numeric value in the hidden cell,
                // beside the localized badge in the next cell.
                Write((int)item.State);
                WriteLiteral("</td>\r\n                    <td data-name=\"State\">\r\n");
#line 34 "Views\WorkOrders\OrdersTable.cshtml"
                         // Only the four states listed get a badge. Any other state value matches
                         // no case, so the State cell is left empty.
                         switch (item.State)
                        {
                            case OrderStateEnum.NewOrder:

#line default
#line hidden
                WriteLiteral("                                    <div style=\"text-align: center; line-height: 1em;\"><span class=\"badge bg-teal\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WorkOrderNew);
                WriteLiteral("</span></div>\r\n");
#line 36 "Views\WorkOrders\OrdersTable.cshtml"
                                    break;
                            case OrderStateEnum.InAction:
                                // An order in progress is split on IsExpired: an expired one gets
                                // the fuchsia badge and the expired-in-action label, and any other
                                // gets the aqua badge.
                                if (item.IsExpired())
                                {

#line default
#line hidden
                WriteLiteral("                                        <div style=\"text-align: center; line-height: 1em;\"><span class=\"badge bg-fuchsia-active\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WorkOrderInActionExpired);
                WriteLiteral("</span></div>\r\n");
#line 39 "Views\WorkOrders\OrdersTable.cshtml"
                                }
                                else
                                {

#line default
#line hidden
                WriteLiteral("                                        <div style=\"text-align: center; line-height: 1em;\"><span class=\"badge bg-aqua\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WorkOrderInAction);
                WriteLiteral("</span></div>\r\n");
#line 42 "Views\WorkOrders\OrdersTable.cshtml"
                                }

                                break;
                            case OrderStateEnum.Completed:

#line default
#line hidden
                WriteLiteral("                                    <div style=\"text-align: center; line-height: 1em;\"><span class=\"badge bg-olive\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WorkOrderCompletedType);
                WriteLiteral("</span></div>\r\n");
#line 46 "Views\WorkOrders\OrdersTable.cshtml"
                                    break;
                            case OrderStateEnum.Canceled:

#line default
#line hidden
                WriteLiteral("                                    <div style=\"text-align: center; line-height: 1em;\"><span class=\"badge bg-gray\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WorkOrderCanceled);
                WriteLiteral("</span></div>\r\n");
#line 48 "Views\WorkOrders\OrdersTable.cshtml"
                                    break;
                        }

#line default
#line hidden
                WriteLiteral("                    </td>\r\n                    <td data-name=\"ID\">");
                Write(item.ID);
                WriteLiteral("</td>\r\n                    <td data-name=\"Title\">");
                // Write HTML-encodes plain string values, so markup characters in a title or code
                // appear as text instead of being parsed.
                Write(item.Title);
                WriteLiteral("</td>\r\n                    <td data-name=\"Code\">");
                Write(item.Code);
                WriteLiteral("</td>\r\n                    <td data-name=\"RecDate\">");
                Write(item.RecDate);
                WriteLiteral("</td>\r\n                    <td data-name=\"StartWork\">\r\n");
#line 53 "Views\WorkOrders\OrdersTable.cshtml"
                         // A null start date shows the NotStarted label in muted italics instead
                         // of a date.
                         if (item.StartWork != null)
                        {

#line default
#line hidden
                WriteLiteral("                            <span>");
                Write(item.StartWork);
                WriteLiteral("</span>\r\n");
#line 55 "Views\WorkOrders\OrdersTable.cshtml"
                        }
                        else
                        {

#line default
#line hidden
                WriteLiteral("                            <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NotStarted);
                WriteLiteral("</i>\r\n");
#line 58 "Views\WorkOrders\OrdersTable.cshtml"
                        }

#line default
#line hidden
                WriteLiteral("                    </td>\r\n                    <td data-name=\"EndWork\">\r\n");
#line 60 "Views\WorkOrders\OrdersTable.cshtml"
                         // The end cell has three outcomes. A set end date is shown as it is. A
                         // start date without an end date shows NotEnded. With neither date set,
                         // it shows NotStarted. For example, an order started but not finished
                         // reads NotEnded.
                         if (item.EndWork != null)
                        {

#line default
#line hidden
                WriteLiteral("                            <span>");
                Write(item.EndWork);
                WriteLiteral("</span>\r\n");
#line 62 "Views\WorkOrders\OrdersTable.cshtml"
                        }
                        else if (item.StartWork != null)
                        {

#line default
#line hidden
                WriteLiteral("                                <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NotEnded);
                WriteLiteral("</i>\r\n");
#line 65 "Views\WorkOrders\OrdersTable.cshtml"
                        }
                        else
                        {

#line default
#line hidden
                WriteLiteral("                                <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NotStarted);
                WriteLiteral("</i>\r\n");
#line 68 "Views\WorkOrders\OrdersTable.cshtml"
                        }

#line default
#line hidden
                WriteLiteral("                    </td>\r\n                    <td data-name=\"Deadline\">\r\n");
#line 70 "Views\WorkOrders\OrdersTable.cshtml"
                         // An order with an end date shows the Completed label here instead of a
                         // date. Otherwise the deadline comes from GetDeadLine, and a null result
                         // shows NotStarted.
                         if (item.EndWork != null)
                        {

#line default
#line hidden
                WriteLiteral("                                <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Completed);
                WriteLiteral("</i>\r\n");
#line 72 "Views\WorkOrders\OrdersTable.cshtml"
                        }
                        else
                        {
                            var deadline = item.GetDeadLine();
                            if (deadline != null)
                            {

#line default
#line hidden
                WriteLiteral("                                    <span>");
                Write(deadline.Value);
                WriteLiteral("</span>\r\n");
#line 77 "Views\WorkOrders\OrdersTable.cshtml"
                            }
                            else
                            {

#line default
#line hidden
                WriteLiteral("                                    <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NotStarted);
                WriteLiteral("</i>\r\n");
#line 80 "Views\WorkOrders\OrdersTable.cshtml"
                            }
                        }

#line default
#line hidden
                WriteLiteral("                    </td>\r\n                    <td data-name=\"ResponsiblePerson\">\r\n");
#line 82 "Views\WorkOrders\OrdersTable.cshtml"
                          
                            // Looks up the user by the order's ResponsiblePersonId and waits for
                            // the result before writing the cell.
                            var user = await userManager.FindByIdAsync(item.ResponsiblePersonId);
                        

#line default
#line hidden
#line 84 "Views\WorkOrders\OrdersTable.cshtml"
                         // When no user is found for the ID, the cell shows the CallTypeUnknown
                         // label instead of a name.
                         if (user == null)
                        {

#line default
#line hidden
                WriteLiteral("                                <i class=\"text-muted\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CallTypeUnknown);
                WriteLiteral("</i>\r\n");
#line 86 "Views\WorkOrders\OrdersTable.cshtml"
                        }
                        else
                        {

#line default
#line hidden
                WriteLiteral("                                <span>");
                // The display name falls back to the email when Name is null, so such a user is
                // written as the email followed by the same email in parentheses.
                Write(user.Name ?? user.Email);
                WriteLiteral(" (");
                Write(user.Email);
                WriteLiteral(")</span>\r\n");
#line 89 "Views\WorkOrders\OrdersTable.cshtml"
                        }

#line default
#line hidden
                WriteLiteral("                    </td>\r\n                    <td data-name=\"Performers\">\r\n                        ");
#line 91 "Views\WorkOrders\OrdersTable.cshtml"
                   // ViewBag.Performers is read with the order ID as the index for every row, so
                   // whatever the caller puts there must give a value for each ID in the model.
                   Write(ViewBag.Performers[item.ID]);

#line default
#line hidden
                WriteLiteral("\r\n                    </td>\r\n                </tr>\r\n");
#line 95 "Views\WorkOrders\OrdersTable.cshtml"
            }

#line default
#line hidden
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n");
#line 98 "Views\WorkOrders\OrdersTable.cshtml"
 // The notice is written after the closing table tags. An empty list therefore still renders the
 // header row, followed by the WellEmpty message in a small well.
 if (Model.Count() == 0)
{

#line default
#line hidden
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);
            WriteLiteral("</div></div>\r\n");
#line 100 "Views\WorkOrders\OrdersTable.cshtml"
}
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
