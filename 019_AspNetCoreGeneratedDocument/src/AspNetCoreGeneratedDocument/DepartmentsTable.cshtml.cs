/*
 * Renders a list of nodes, each with the departments allowed for it, as one HTML table of node
 * header rows and indented department rows. ExecuteAsync writes the table head, then, for every
 * node in Model, a header row with the node's ID and name. After each header come the rows that
 * epl builds for each of that node's top-level departments. epl walks a department tree
 * depth-first and returns its rows as one string with the names already encoded, which is then
 * written raw. When Model holds no nodes, the table is still written with an empty body, and a
 * centered notice follows it.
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
    
    #line 1 "/Views/TariscopeViews/DepartmentsTable.cshtml"
    using QuataRo.Tariscope.WebAdministration;
    
    #line default
    #line hidden
    using Microsoft.AspNetCore.Html;
    using Microsoft.AspNetCore.Mvc.Razor;
    using QuataRo.Tariscope.WebAdministration.LDAP;
    using QuataRo.Tariscope.Syncronization;
    using QuataRo.Tariscope.WebAdministration.AI.Engine;
    using QuataRo.Tariscope.WebAdnimistration.CallBilling;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.Dashboard;
    using QuataRo.Tariscope.Parser.Equipment;
    using QuataRo.Tariscope.Parser.Equipment2;
    using QuataRo.FlowCollector.Configuration;
    using QuataRo.Tariscope.WebAdministration.License;
    using QuataRo.Fraud.Models;
    using QuataRo.Shared.NewsFeed;
    using QuataRo.Tariscope.WebAdministration.TCX.Integration;
    using QuataRo.Tariscope.WebAdministration.SureTax;
    using QuataRo.Tariscope.WebAdministration.Mailer;
    using QuataRo.Tariscope.Common;
    using QuataRo.Tariscope.DataSource.Radius;
    using QuataRo.Tariscope.DataSource.WebServicesOXO;
    using QuataRo.Tariscope.WebAdministration.Settings;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    using QuataRo.Tariscope.WebAdministration.Reporting.Models;
    using Microsoft.Data.SqlClient;
    using System.Linq;
    using System.Text.Encodings.Web;
    using Microsoft.CSharp;
    using System.Security.Claims;
    using System.IO.Ports;
    using QuataRo.Tariscope.ScriptedImport;
    
    #line 5 "/Views/TariscopeViews/DepartmentsTable.cshtml"
    
    #line default
    #line hidden
    
    #line 3 "/Views/TariscopeViews/DepartmentsTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;
    
    #line default
    #line hidden
    /// <summary>
    /// Ties this class to its view source and imports file by path and SHA-256 checksum.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"70a91320858c0bc2aa5e73f3c15bc1cf45dc9df53ecd8193c55d88729e5aabd9", @"/Views/TariscopeViews/DepartmentsTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_TariscopeViews_DepartmentsTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeForDepartmentModel>>
    {
        #line hidden
        /// <summary>
        /// These injected helpers are assigned by the view activator before ExecuteAsync runs, and
        /// the private setters keep other code from replacing them.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        /// <summary>
        /// Html is typed to the same list type as Model.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeForDepartmentModel>> Html { get; private set; }
        /// <summary>
        /// Output is written strictly in document order. The head, body rows, closing tags and
        /// empty notice must keep this sequence for the markup to nest correctly.
        /// </summary>
        public override async System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n\r\n");

#nullable restore

            #line 2 "/Views/TariscopeViews/DepartmentsTable.cshtml"
            
    // The first heading cell is hidden, so only the name and subgroup columns show.
    WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-SDD\" class=\"table tableSM table-tariscope table-condensed\">\r\n        <thead>\r\n            <tr>\r\n                <td hidden>#</td>\r\n                <td style=\"font-weight: bold;\">");
            // The localized headings go through Write, which HTML-encodes them.
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Name);
            WriteLiteral("</td>\r\n                <td style=\"font-weight: bold;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewSubgroups);
            WriteLiteral("</td>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");

            
            #line default
            #line hidden
            
            #line 20 "/Views/TariscopeViews/DepartmentsTable.cshtml"
             // Each node yields one header row followed by the rows of all its departments and
             // their descendants, so node groups appear in list order.
             foreach (var item in Model)
            {

            
            
            #line default
            #line hidden
// data-name marks this row as a node heading, setting it apart from department rows, which carry
// SDDataHidden and SDDataDisplay cells instead.
WriteLiteral("                    <tr data-name='SDDataNonSelect'>\r\n                        <th hidden>");
            
            #line 23 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                                  Write(item.ID);

            
            #line default
            #line hidden
WriteLiteral("</th>\r\n                        <th colspan=\"2\">");
            
            #line 24 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                                       // The name cell spans both visible columns because a node
                                       // row has no subgroup count.
                                       Write(item.NodeName);

            
            #line default
            #line hidden
WriteLiteral("</th>\r\n                    </tr>\r\n");
            
            #line 26 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                         // Only a node's top-level departments are passed here, and epl reaches
                         // their children itself.
                         foreach (var dep in item.AllowedDepratments)
                        {

            
            
            #line default
            #line hidden
            
            #line 28 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                               // WriteLiteral emits epl's markup unchanged, and epl encodes the
                               // department name itself before inserting it.
                               WriteLiteral(epl(dep, 1));

            
            #line default
            #line hidden
            
            #line 28 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                                                  

                        }

            
            
            #line default
            #line hidden
            
            #line 31 "/Views/TariscopeViews/DepartmentsTable.cshtml"
              
            }

            
            #line default
            #line hidden
            // Closes the table even when no rows were written.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");

#nullable restore

            #line 36 "/Views/TariscopeViews/DepartmentsTable.cshtml"
      
        // An empty list leaves a table with only its head, so this notice is added below it; a
        // non-empty list skips it.
        if (Model.Count() == 0)
        {

#line default
#line hidden
#nullable disable

            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");

#nullable restore

#line 39 "/Views/TariscopeViews/DepartmentsTable.cshtml"
                                                    // WellEmpty is the localized empty-list text,
                                                    // encoded by Write.
                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);

#line default
#line hidden
#nullable disable

            WriteLiteral("</div></div>\r\n");

#nullable restore

#line 40 "/Views/TariscopeViews/DepartmentsTable.cshtml"
        }
    

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
#nullable restore

#line 43 "/Views/TariscopeViews/DepartmentsTable.cshtml"
           
    /// <summary>
    /// Builds the row for department d and, recursively, the rows of all its descendants,
    /// depth-first in child order, and returns them as one string. level sets the indent: padding
    /// is level * 15 pixels, so a top-level department called with 1 gets 15px, its child 30px and
    /// a grandchild 45px. A department with two childless children yields three rows: itself, then
    /// each child.
    /// </summary>
    internal static string epl(QuataRo.Tariscope.WebAdministration.Models.Account.AllowedDepartmentModel d, int level = 1)
    {
        string pr = "";
        // Each row has a hidden ID cell, then the indented name, with null treated as empty and
        // HTML-encoded. The last cell is the count of direct children only, not all descendants.
        pr += "<tr>" + string.Format("<td data-name='SDDataHidden' hidden>{0}</td>", d.ID) + string.Format("<td data-name='SDDataDisplay' style='padding-left: {0}px !important;'>{1}</td>", level * 15, HtmlEncoder.Default.Encode(d.Name ?? string.Empty)) + string.Format("<td>{0}</td>", d.Children.Count) + "</tr>";
        // Child rows are appended right after their parent's row, so each subtree stays contiguous
        // under its parent.
        foreach (var l in d.Children)
            pr += epl(l, level + 1);

        // For a department with no children, this is just its own single row.
        return pr;
    }

#line default
#line hidden
#nullable disable
    }
}
#pragma warning restore 1591
