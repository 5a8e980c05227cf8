/*
 * Renders a list of nodes with their devices as a table of switch-style checkboxes, one per
 * device, showing which devices are allowed. ExecuteAsync writes a style block and the table head,
 * then, for every node in Model, a header row with the node's hidden ID and name, followed by one
 * row per device. Each device row holds a hidden checkbox, a label bound to it by id, and the
 * device name. The checkbox is pre-checked from IsAllowed and named by the device ID. An empty
 * Model yields an empty table body followed by a centered notice.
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
    
    #line 1 "/Views/TariscopeViews/DevicesTable.cshtml"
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
    
    #line 5 "/Views/TariscopeViews/DevicesTable.cshtml"
    
    #line default
    #line hidden
    
    #line 3 "/Views/TariscopeViews/DevicesTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;
    
    #line default
    #line hidden
    /// <summary>
    /// Ties this class to its view source and imports file by path and SHA-256 checksum.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"1b44050bccf7df17d76fb1b1f5e559ceb34ddd01522f1c45075f9e5fdb2583c1", @"/Views/TariscopeViews/DevicesTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_TariscopeViews_DevicesTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeModel>>
    {
        #line hidden
        /// <summary>
        /// Assigned by the view activator before ExecuteAsync runs; nothing in this class sets
        /// them.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeModel>> Html { get; private set; }
        public override async System.Threading.Tasks.Task ExecuteAsync()
        {
            // The borderless rule strips cell borders only inside elements carrying that class,
            // which this table does. The two head rows are empty, so no column headings show.
            WriteLiteral("\r\n<style>\r\n    .borderless td, .borderless th, .borderless tr {\r\n        border: none !important;\r\n    }\r\n</style>\r\n\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-devices\" class=\"table table-tariscope table-condensed borderless\">\r\n        <thead>\r\n            <tr></tr>\r\n            <tr></tr>\r\n        </thead>\r\n        <tbody>\r\n");

            
            #line 19 "/Views/TariscopeViews/DevicesTable.cshtml"
             // Nodes and their devices are written in list order, with each node's header row
             // directly before its devices.
             foreach (var item in Model)
            {

            
            
            #line default
            #line hidden
// The first header cell keeps the node ID in the markup but hidden, so only the name shows.
WriteLiteral("                <tr>\r\n                    <th hidden>");
            
            #line 22 "/Views/TariscopeViews/DevicesTable.cshtml"
                          Write(item.ID);

            
            #line default
            #line hidden
WriteLiteral("</th>\r\n                    <th>");
            
            #line 23 "/Views/TariscopeViews/DevicesTable.cshtml"
                   Write(item.NodeName);

            
            #line default
            #line hidden
WriteLiteral("</th>\r\n                </tr>\r\n");
            
            #line 25 "/Views/TariscopeViews/DevicesTable.cshtml"
                 // A node with no devices still gets its header row, just with nothing under it.
                 foreach (var device in item.AllowedDevices)
                {
            
            
            #line default
            #line hidden
// The hidden first cell repeats the device ID that the checkbox attributes below also carry.
WriteLiteral("                    <tr>\r\n                        <td hidden>");
            
            #line 27 "/Views/TariscopeViews/DevicesTable.cshtml"
                              Write(device.ID);

            
            #line default
            #line hidden
// The 30px left margin indents device rows under the node header. The checkbox itself is hidden;
// the label after it is what the user sees and clicks.
WriteLiteral("</td>\r\n                        <td>\r\n                            <div class=\"button-group inline\" style=\"display: inline-flex; vertical-align: middle; margin-right: 5px; margin-left: 30px;\">\r\n                                <input type=\"checkbox\" hidden=\"hidden\" data-name=\"");
            
            #line 29 "/Views/TariscopeViews/DevicesTable.cshtml"
            // Write HTML-encodes the name, so a quote in it does not close the data-name
            // attribute.
            Write(device.DeviceName);

            
            #line default
            #line hidden
            WriteLiteral("\"");
            // Opens the id attribute with its prefix, its suffix and the number of value parts
            // that follow, here two. The numeric arguments are positions in the view source, not
            // output. For device ID 42 the result is id="SelectedDevice_42".
            BeginWriteAttribute("id", " id=\"", 1067, "\"", 1097, 2);
            // The literal prefix is written as is (isLiteral true), while the ID part below is
            // encoded (false).
            WriteAttributeValue("", 1072, "SelectedDevice_", 1072, 15, true);
            
            #line 29 "/Views/TariscopeViews/DevicesTable.cshtml"
WriteAttributeValue("", 1087, device.ID, 1087, 10, false);

            
            #line default
            #line hidden
            EndWriteAttribute();
            // data-device carries the bare ID, so the ID is available without stripping the
            // SelectedDevice_ prefix.
            WriteLiteral(" data-device=\"");
            
            #line 29 "/Views/TariscopeViews/DevicesTable.cshtml"
                                                                                     Write(device.ID);

            
            #line default
            #line hidden
            WriteLiteral("\" data-val=\"true\" value=\"true\"");
            // Three parts make the name: for device ID 42 it becomes AllowedDevices[42], an
            // indexed name that MVC model binding can map to a collection keyed by device ID. In a
            // standard form submission, only checked boxes are sent, each with value true, so
            // unchecked devices are absent rather than false.
            BeginWriteAttribute("name", " name=\"", 1152, "\"", 1185, 3);
            WriteAttributeValue("", 1159, "AllowedDevices[", 1159, 15, true);
            
            #line 29 "/Views/TariscopeViews/DevicesTable.cshtml"
WriteAttributeValue("", 1174, device.ID, 1174, 10, false);

            
            #line default
            #line hidden
            WriteAttributeValue("", 1184, "]", 1184, 1, true);
            EndWriteAttribute();
            // The space separates the optional checked attribute from the name attribute.
            WriteLiteral(" ");
            
            #line 29 "/Views/TariscopeViews/DevicesTable.cshtml"
                                                                                                                                                                                       // Emits the bare checked attribute for allowed
                                                                                                                                                                                       // devices and an empty string otherwise. An allowed
                                                                                                                                                                                       // device with ID 42 therefore ends as
                                                                                                                                                                                       // name="AllowedDevices[42]" checked>.
                                                                                                                                                                                       Write(device.IsAllowed ? "checked" : "");

            
            #line default
            #line hidden
            WriteLiteral(">\r\n                                <label");
            // The label id is switch_ plus the device ID, for example switch_42, distinct from the
            // checkbox's SelectedDevice_42.
            BeginWriteAttribute("id", " id=\"", 1264, "\"", 1286, 2);
            WriteAttributeValue("", 1269, "switch_", 1269, 7, true);
            
            #line 30 "/Views/TariscopeViews/DevicesTable.cshtml"
WriteAttributeValue("", 1276, device.ID, 1276, 10, false);

            
            #line default
            #line hidden
            EndWriteAttribute();
            WriteLiteral(" class=\"switch\"");
            // The for attribute points at the hidden checkbox's id, so clicking the label toggles
            // that checkbox under standard HTML label behavior.
            BeginWriteAttribute("for", " for=\"", 1302, "\"", 1333, 2);
            WriteAttributeValue("", 1308, "SelectedDevice_", 1308, 15, true);
            
            #line 30 "/Views/TariscopeViews/DevicesTable.cshtml"
WriteAttributeValue("", 1323, device.ID, 1323, 10, false);

            
            #line default
            #line hidden
            EndWriteAttribute();
            WriteLiteral(" style=\"margin-bottom: 2px;\"></label> <span style=\"margin-left:10px;\">");
            
            #line 30 "/Views/TariscopeViews/DevicesTable.cshtml"
                                                                                                                       // The visible name is encoded by Write, like the
                                                                                                                       // data-name copy.
                                                                                                                       Write(device.DeviceName);

            
            #line default
            #line hidden
            WriteLiteral("</span>\r\n                            </div>\r\n                        </td>\r\n                    </tr>\r\n");
            
            #line 34 "/Views/TariscopeViews/DevicesTable.cshtml"
                }
            }

            
            #line default
            #line hidden
// Closes the table whether or not any rows were written.
WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");

#nullable restore

            #line 40 "/Views/TariscopeViews/DevicesTable.cshtml"
      
        // With no nodes, only the head and an empty body were written, so this notice appears
        // beneath them; otherwise it is skipped.
        if (Model.Count() == 0)
        {

#line default
#line hidden
#nullable disable

            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");

#nullable restore

#line 43 "/Views/TariscopeViews/DevicesTable.cshtml"
                                                    // WellEmpty is the localized empty-list text,
                                                    // HTML-encoded by Write.
                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);

#line default
#line hidden
#nullable disable

            WriteLiteral("</div></div>\r\n");

#nullable restore

#line 44 "/Views/TariscopeViews/DevicesTable.cshtml"
        }
    

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
