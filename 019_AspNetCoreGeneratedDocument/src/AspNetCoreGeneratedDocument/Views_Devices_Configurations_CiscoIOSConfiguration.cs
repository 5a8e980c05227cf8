/*
 * Renders the settings form for the CiscoIOSConfiguration parser model. ExecuteAsync writes a POST
 * form aimed at the Devices controller's SaveConfiguration action, with the same form id as the
 * CDRFormatASBCE view. Inside it are eight toggle switches, each a checkbox bound to one boolean
 * model property, paired with a switch label and a localized caption. Localized Save and Cancel
 * buttons follow. Every checkbox is built through the injected Html helper, so the injected
 * properties must be set before rendering.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc.Razor.Internal;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using QuataRo.Tariscope.WebAdministration;
    using Resources = QuataRo.Tariscope.WebAdministration.Resources;

    /// <summary>
    /// The first checksum covers this view's .cshtml file. The second covers the shared
    /// _ViewImports.cshtml, which has the same hash as in the CDRFormatASBCE view.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"7849181a04a65fca0d2cf321cb3250d904969e91bb4e392b4755b4c8e22a645a", @"/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Devices_Configurations_CiscoIOSConfiguration : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.Parser.CiscoIOSConfiguration>
    {
        #pragma warning disable 1998
        /// <summary>
        /// The writes run strictly in sequence with no await, which is why warning 1998 is
        /// suppressed. The order of the calls is the order of the HTML in the response.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n");
#nullable restore
#line 11 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
 // The using block wraps all eight toggles and the buttons in one form. Disposing the MvcForm at
 // the closing brace writes the closing form tag.
 using (Html.BeginForm("SaveConfiguration", "Devices", FormMethod.Post, new { id = "PBXEditConfigurationFrom" }))
{

#line default
#line hidden
#nullable disable
            // Each col-md-6 cell takes half of the twelve-column Bootstrap row, so the eight
            // toggles lay out two per line. The empty control-label keeps the same top spacing in
            // every cell.
            WriteLiteral(@"    <div class=""row"">
        <div class=""col-md-6"">
            <label for=""ExtendedLog"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 16 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // CheckBoxFor emits the checkbox with an id taken from the property name, plus a hidden
           // false input, so an unchecked toggle still posts a value.
           Write(Html.CheckBoxFor(model => model.ExtendedLog, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            // The switch label's for attribute has to match the checkbox id written just above. If
            // the property is renamed, this literal must change with it, or clicking the switch
            // stops toggling the box.
            WriteLiteral(@"
                <label class=""switch"" for=""ExtendedLog"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 18 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               // Captions come from the shared Resource class, so
                                                               // the displayed text follows the request culture
                                                               // rather than the property name; this one uses the
                                                               // Cisco-specific SaveAllFieldsCisco entry.
                                                               Write(Resources.Resource.SaveAllFieldsCisco);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""IgnoreZone"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 23 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // Same pattern as ExtendedLog: a bound checkbox, then a literal switch label whose for
           // value must match, then a localized caption.
           Write(Html.CheckBoxFor(model => model.IgnoreZone, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""IgnoreZone"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 25 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.Notimezonecorrection);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""UseDnPlanes"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 30 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // The UseDnPlanes toggle has a caption resource with the same name as the property; the
           // captions for IgnoreZone and UseCollectedCdn use differently named resources.
           Write(Html.CheckBoxFor(model => model.UseDnPlanes, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""UseDnPlanes"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 32 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.UseDnPlanes);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""UseCollectedCdn"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 37 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           Write(Html.CheckBoxFor(model => model.UseCollectedCdn, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""UseCollectedCdn"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 39 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.Usecollecteddialnumber);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""IgnoreNoAnswered"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 44 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // IgnoreNoAnswered is captioned by the Ignoreunanswered resource, so a search by
           // property name will not find its caption key.
           Write(Html.CheckBoxFor(model => model.IgnoreNoAnswered, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""IgnoreNoAnswered"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 46 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.Ignoreunanswered);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""NoFeatureRecords"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 51 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           Write(Html.CheckBoxFor(model => model.NoFeatureRecords, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""NoFeatureRecords"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 53 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.NoFeatureRecords);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""ReverseCallDirection"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 58 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // The ReverseCallDirection and CallingUserAsOriginator toggles below both use caption
           // resources named like their properties.
           Write(Html.CheckBoxFor(model => model.ReverseCallDirection, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""ReverseCallDirection"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 60 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.ReverseCallDirection);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-6"">
            <label for=""CallingUserAsOriginator"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 65 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
           // This is the eighth and last toggle, so its cell fills the fourth line of the grid.
           Write(Html.CheckBoxFor(model => model.CallingUserAsOriginator, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""CallingUserAsOriginator"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 67 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                               Write(Resources.Resource.CallingUserAsOriginator);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
            </div>
        </div>
        <div class=""col-md-12 text-right"" style=""margin-top: 15px;"">
            <div class=""btn-group"">
                <button type=""button"" class=""btn btn-success"" onclick=""SendConfiguration(this)"" data-dismiss=""modal"">");
#nullable restore
#line 71 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                                                                  // With type button, clicking Save runs
                                                                                                  // SendConfiguration with this button and does not
                                                                                                  // submit the form directly; data-dismiss closes the
                                                                                                  // modal.
                                                                                                  Write(Resources.Resource.Save);

#line default
#line hidden
#nullable disable
            // Cancel only dismisses the modal. It posts nothing, so changed toggles are simply
            // left unsent.
            WriteLiteral("</button>\r\n                <button type=\"button\" data-dismiss=\"modal\" class=\"btn btn-default\">");
#nullable restore
#line 72 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
                                                                             Write(Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
            WriteLiteral("</button>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
#nullable restore
#line 75 "/Views/Devices/Configurations/CiscoIOSConfiguration.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
        /// <summary>
        /// These RazorInject properties are assigned during page activation; only Html is used by
        /// ExecuteAsync in this view.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        /// <summary>
        /// The helper is typed to CiscoIOSConfiguration, so the CheckBoxFor lambdas are checked at
        /// build time against that model's properties.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<QuataRo.Tariscope.Parser.CiscoIOSConfiguration> Html { get; private set; }
    }
}
#pragma warning restore 1591
