#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using System.Security.Claims;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Identity;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Localization;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.Resources;
    #nullable restore
    #line 1 "/Views/Database/DatabaseConnectionsTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;

    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 2 "/Views/Database/DatabaseConnectionsTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;

    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 3 "/Views/Database/DatabaseConnectionsTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;

    #line default
    #line hidden
    #nullable disable
    internal sealed partial class Views_Database_DatabaseConnectionsTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<DatabaseConnectionsModel>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Runs synchronously despite the async signature, since nothing inside awaits. Model must
        /// be non-null, because the foreach and Count() read it. ViewBag.columnArray must hold at
        /// least sixteen indexable entries, because indexes 0 through 15 are read once for the
        /// header and again for every row. If the entry is missing or too short, the dynamic lookup
        /// throws at run time and the page stops partway through rendering.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // Opens the wrapper and the table. The inline opacity 0 renders the table invisible,
            // and nothing in this method changes that, so showing it depends on whatever styles or
            // scripts the page adds. The literal ends with "<th " so the next write lands inside
            // the opening tag.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-databaseconns\" class=\"table tableSM table-bordered table-tariscope\" style=\"opacity: 0;\">\r\n        <thead>\r\n            <tr>\r\n                <th ");
#nullable restore
#line 10 "/Views/Database/DatabaseConnectionsTable.cshtml"
// Column 0's flag decides what BoolToHidden places inside the th tag, between "th " and ">". That
// output must therefore be attribute text or nothing. The same index is read for this column's
// cell in every body row, so the header and its cells are shown or hidden together.
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));

#line default
#line hidden
#nullable disable
            // Closes the opening tag, so the localized title written next becomes the header text.
            WriteLiteral(">");
#nullable restore
#line 10 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                               // Header titles come from the Resource class and
                                                                               // follow its localized strings. Write HTML-encodes
                                                                               // the string before it reaches the output.
                                                                               Write(Resource.DBConnTablePID);

#line default
#line hidden
#nullable disable
            // Every column repeats one pattern: close the previous header, then open the next th
            // and leave it open for the visibility attribute. Adding, removing or reordering a
            // column means changing the header, the body cell at the same position and the
            // columnArray index together, or titles and cells drift apart.
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 11 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 11 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                          Write(Resource.DBConnTableUser);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 12 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 12 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                              Write(Resource.DBConnTableDatabase);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 13 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 13 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                           Write(Resource.DBConnTableStatus);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 14 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 14 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                              Write(Resource.DBConnTableTrans);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 15 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 15 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                          Write(Resource.DBConnTableCmd);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 16 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 16 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                          Write(Resource.DBConnTableApp);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 17 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 17 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                           Write(Resource.DBConnTableWait);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 18 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 18 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                          Write(Resource.DBConnTableCPU);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 19 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 19 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                           Write(Resource.DBConnTableIO);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 20 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[10]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 20 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                             Write(Resource.DBConnTableMuse);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 21 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[11]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 21 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                            Write(Resource.DBConnTableLogin);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 22 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[12]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 22 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                             Write(Resource.DBConnTableLastB);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 23 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[13]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 23 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                             Write(Resource.DBConnTableHost);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 24 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[14]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 24 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                            Write(Resource.DBConnTableLib);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th ");
#nullable restore
#line 25 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[15]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 25 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                            // Index 15 is the last index read. With a
                                                                            // sixteen-entry columnArray, each index from 0 to 15
                                                                            // is used once in the header and once per row.
                                                                            Write(Resource.DBConnTableMAC);

#line default
#line hidden
#nullable disable
            // Ends the header row and opens tbody. Rows are appended directly after this, one per
            // model item.
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 28 "/Views/Database/DatabaseConnectionsTable.cshtml"
             // Walks the model in list order, so rows appear in the order the caller built them,
             // with no sorting or filtering here. Example: a list of 3 connections yields 3 tr
             // elements holding 48 td cells. An empty list runs the body zero times and leaves
             // tbody empty. A null Model throws here, after the header has already been written.
             foreach (DatabaseConnectionsModel m in Model)
            {

#line default
#line hidden
#nullable disable
            // Each row opens a tr and leaves its first td open for the visibility attribute,
            // mirroring the header.
            WriteLiteral("                <tr>\r\n                    <td ");
#nullable restore
#line 30 "/Views/Database/DatabaseConnectionsTable.cshtml"
// columnArray[0] is looked up again for every row rather than cached, so each row makes sixteen
// dynamic lookups. Cells match their header as long as the ViewBag entry does not change during
// rendering.
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));

#line default
#line hidden
#nullable disable
            // The data-name value is a fixed literal equal to the name of the property written
            // into the cell. Renaming a property in DatabaseConnectionsModel does not update these
            // attributes, so they must be edited by hand to stay aligned.
            WriteLiteral(" data-name=\"ProcessID\">");
#nullable restore
#line 30 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                             // Write HTML-encodes the value's text. A null value
                                                                                                             // writes nothing, which leaves an empty cell rather
                                                                                                             // than failing the render.
                                                                                                             Write(m.ProcessID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 31 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"User\">");
#nullable restore
#line 31 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                       // Text values such as the user name are encoded
                                                                                                       // before output, so markup characters in them appear
                                                                                                       // as literal text instead of becoming part of the
                                                                                                       // table.
                                                                                                       Write(m.User);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 32 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Database\">");
#nullable restore
#line 32 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                           Write(m.Database);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 33 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Status\">");
#nullable restore
#line 33 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                         Write(m.Status);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 34 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Transactions\">");
#nullable restore
#line 34 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                               // Each cell shows the property value as is. Any
                                                                                                               // totals, units or formatting must already be
                                                                                                               // present in the model, because this view does no
                                                                                                               // arithmetic.
                                                                                                               Write(m.Transactions);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 35 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Command\">");
#nullable restore
#line 35 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                           Write(m.Command);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 36 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Application\">");
#nullable restore
#line 36 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                             Write(m.Application);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 37 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"WaitTime\">");
#nullable restore
#line 37 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                            // The wait value is written exactly as the model
                                                                                                            // holds it, with no unit or conversion added here.
                                                                                                            Write(m.WaitTime);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 38 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"CPU\">");
#nullable restore
#line 38 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                      Write(m.CPU);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 39 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"IO\">");
#nullable restore
#line 39 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                       Write(m.IO);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 40 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[10]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"MemoryUsage\">");
#nullable restore
#line 40 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                           Write(m.MemoryUsage);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 41 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[11]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"LoginTime\">");
#nullable restore
#line 41 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                           // No format string is applied here. For values that
                                                                                                           // are not HTML content, the cell shows the value's
                                                                                                           // default string form, so any date or number
                                                                                                           // formatting has to happen in the model.
                                                                                                           Write(m.LoginTime);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 42 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[12]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"LastBatch\">");
#nullable restore
#line 42 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                            Write(m.LastBatch);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 43 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[13]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"Host\">");
#nullable restore
#line 43 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                        Write(m.Host);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 44 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[14]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"NetLib\">");
#nullable restore
#line 44 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                         Write(m.NetLib);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    <td ");
#nullable restore
#line 45 "/Views/Database/DatabaseConnectionsTable.cshtml"
Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[15]));

#line default
#line hidden
#nullable disable
            WriteLiteral(" data-name=\"NetAddress\">");
#nullable restore
#line 45 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                                                                            // The last cell of the row. NetAddress uses the
                                                                                                            // column-15 flag, like the header titled by
                                                                                                            // Resource.DBConnTableMAC, so header and cell pair
                                                                                                            // by index, not by name.
                                                                                                            Write(m.NetAddress);

#line default
#line hidden
#nullable disable
            // Closes the row before the loop's closing brace, so each iteration writes exactly one
            // complete tr.
            WriteLiteral("</td>\r\n                </tr>\r\n");
#nullable restore
#line 47 "/Views/Database/DatabaseConnectionsTable.cshtml"
            }

#line default
#line hidden
#nullable disable
            // The table is closed unconditionally. An empty model therefore still yields a full
            // table with a header and an empty body before the notice check runs.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 51 "/Views/Database/DatabaseConnectionsTable.cshtml"
// The notice appears only when the list has no items; with one or more rows nothing more is
// written. For a List, Count() returns the stored count without enumerating the items again.
if (Model.Count() == 0)
{

#line default
#line hidden
#nullable disable
            // The notice sits below the table in a centered well box, separated from it by a line
            // break.
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 53 "/Views/Database/DatabaseConnectionsTable.cshtml"
                                                    // The message comes from Resource.WellEmpty and is
                                                    // HTML-encoded on output, like the other resource
                                                    // strings.
                                                    Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            // Closes both notice divs. This is the last output of the view.
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 54 "/Views/Database/DatabaseConnectionsTable.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
