/*
 * Renders the devices table from a list of AllowedNodeModel. Each node gets a header row with its
 * hidden ID and its name, followed by one row per device with a hidden checkbox and a label styled
 * as a switch. The checkbox is named AllowedDevices[ID] with value true and starts checked when
 * IsAllowed is set, so a form that holds it posts one entry for each device whose switch is on. A
 * notice follows the table when the list holds no nodes. The injected helpers at the end are
 * filled before ExecuteAsync runs.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Html;
    using Microsoft.AspNetCore.Http;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.Localization;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.Models.Account;
    using QuataRo.Tariscope.WebAdministration.Resources;
    using Microsoft.Extensions.Localization;

    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"5c7791148b6940978ed87a958413faf7774a6c9b59c5d356ca8b05f34610fe6a", @"/Views/Account/DevicesTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Account_DevicesTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeModel>>
    {
#pragma warning disable 1998
        /// <summary>
        /// The method is async but has no await, which is why warning 1998 is turned off around it.
        /// It writes the whole page to the output in one pass.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // The style block strips borders from the table. The head holds two empty rows, so all
            // visible content sits in the body.
            WriteLiteral("\r\n<style>\r\n    .borderless td, .borderless th, .borderless tr {\r\n        border: none !importa" +
                "nt;\r\n    }\r\n</style>\r\n\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-devices" +
                "\" class=\"table table-tariscope table-condensed borderless\">\r\n        <thead>\r\n          " +
                "  <tr></tr>\r\n            <tr></tr>\r\n        </thead>\r\n        <tbody>\r\n");
            #nullable restore
#line 14 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
             // Nodes are drawn in list order, with no sorting here. A null Model throws at this
             // loop.
             foreach (var n in Model)
            {

#line default
#line hidden
#nullable disable
            // The node's ID goes into a hidden header cell, so it stays in the markup without
            // being seen.
            WriteLiteral("                <tr>\r\n                    <th hidden>");
            #nullable restore
#line 17 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                          // Write HTML-encodes its value, so names with markup characters show as
                          // text.
                          Write(n.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th>");
            #nullable restore
#line 18 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                   Write(n.NodeName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                </tr>\r\n");
            #nullable restore
#line 20 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                 // A null AllowedDevices throws here. An empty one leaves the node's header row
                 // with no device rows beneath it.
                 foreach (var device in n.AllowedDevices)
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <tr>\r\n                        <td hidden>");
            #nullable restore
#line 22 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                              Write(device.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td>\r\n                            <div class=\"button-group inline\" data-sv-node-id=\"");
            #nullable restore
#line 24 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                                                        // Both the wrapper div and the checkbox carry the
                                                                                        // device's NodeID, which ties each switch to the
                                                                                        // node it belongs to.
                                                                                        Write(device.NodeID);

#line default
#line hidden
#nullable disable
            WriteLiteral(@""" style=""display: inline-flex; vertical-align: middle; margin-right: 5px; margin-left: 30px;"">
                                <input type=""checkbox"" hidden=""hidden"" data-v-node-id=""");
            #nullable restore
#line 25 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                                                  Write(device.NodeID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\"");
            // The id is the literal prefix plus device.ID. For example, device 42 gives id
            // "AllowDevice_42", which the label's for attribute must repeat exactly.
            BeginWriteAttribute("id", " id=\"", 1101, "\"", 1128, 2);
            WriteAttributeValue("", 1106, "AllowDevice_", 1106, 12, true);
#nullable restore
#line 25 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
WriteAttributeValue("", 1118, device.ID, 1118, 10, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" data-device=\"");
            #nullable restore
#line 25 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                                                                                           Write(device.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" data-val=\"true\" value=\"true\"");
            // The name is built the same way, so device 42 posts as AllowedDevices[42]=true. An
            // unchecked box is not posted at all, so only switched-on devices arrive.
            BeginWriteAttribute("name", " name=\"", 1183, "\"", 1216, 3);
            WriteAttributeValue("", 1190, "AllowedDevices[", 1190, 15, true);
#nullable restore
#line 25 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
WriteAttributeValue("", 1205, device.ID, 1205, 10, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue("", 1215, "]", 1215, 1, true);
            EndWriteAttribute();
            WriteLiteral(" ");
            #nullable restore
#line 25 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                                                                                                                                    // Writes "checked" or an empty string, so the box
                                                                                                                                                                    // starts in the state held by IsAllowed.
                                                                                                                                                                    Write(device.IsAllowed ? "checked" : "");

#line default
#line hidden
#nullable disable
            WriteLiteral(">\r\n                                <label");
            // The label's id is switch_ plus the device ID. Its for attribute names the checkbox,
            // so clicking the label toggles the hidden box.
            BeginWriteAttribute("id", " id=\"", 1295, "\"", 1317, 2);
            WriteAttributeValue("", 1300, "switch_", 1300, 7, true);
#nullable restore
#line 26 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
WriteAttributeValue("", 1307, device.ID, 1307, 10, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" class=\"switch\"");
            BeginWriteAttribute("for", " for=\"", 1333, "\"", 1361, 2);
            // This prefix must match the checkbox's AllowDevice_ prefix, or the label stops
            // toggling the box.
            WriteAttributeValue("", 1339, "AllowDevice_", 1339, 12, true);
#nullable restore
#line 26 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
WriteAttributeValue("", 1351, device.ID, 1351, 10, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" style=\"margin-bottom: 2px;\"></label> <span style=\"margin-left:10px;\">");
            #nullable restore
#line 26 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                                                                                                                                                    // The device name sits beside the switch and is
                                                                                                                                                                                    // HTML-encoded by Write.
                                                                                                                                                                                    Write(device.DeviceName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n                            </div>\r\n                        </td>\r\n                    </tr>\r\n");
            #nullable restore
#line 30 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                }
            }

#line default
#line hidden
#nullable disable
            // The table is closed before the empty check, so the notice always appears outside the
            // table markup.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
            #nullable restore
#line 35 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
    
    // Only nodes are counted. A list of nodes that have no devices still skips the notice and
    // shows the header rows alone.
    if (Model.Count() == 0)
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
            #nullable restore
#line 39 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
                                                    // The notice text comes from the shared resource, so
                                                    // its wording follows the current culture.
                                                    Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
            #nullable restore
#line 40 "/Users/developer/Documents/Development/TariscopeWebAdministration/TariscopeWebAdministration/Views/Account/DevicesTable.cshtml"
    }

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Html is typed to the node list, so its expression helpers resolve against
        /// List&lt;AllowedNodeModel&gt;.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<List<QuataRo.Tariscope.WebAdministration.Models.Account.AllowedNodeModel>> Html { get; private set; }
    }
}
#pragma warning restore 1591
