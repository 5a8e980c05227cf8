/*
 * Renders the settings form for the CDRFormatASBCE parser model. ExecuteAsync writes fixed markup
 * and one checkbox bound to CrateTable inside a POST form aimed at the Devices controller's
 * SaveConfiguration action, followed by localized Save and Cancel buttons. The Html helper and the
 * other injected properties must be set before ExecuteAsync runs, because the form and the
 * checkbox are built through Html.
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
    /// These attributes hold SHA-256 checksums of the view source and of _ViewImports.cshtml, which
    /// Razor hosting can compare to detect that either source has changed.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"b54c79143d541303fec356839ed0506b115530fc4039857ea1c28cf3bfd6e67a", @"/Views/Devices/Configurations/CDRFormatASBCE.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Devices_Configurations_CDRFormatASBCE : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<global::QuataRo.Tariscope.Parser.CDRFormatASBCE>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Markup reaches the response in the order of the WriteLiteral and Write calls, so
        /// reordering them reorders the HTML. There is no await, which is why warning 1998 is
        /// suppressed around this method.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n");
#nullable restore
#line 11 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
 // Disposing the MvcForm at the end of this using block writes the closing form tag, so every
 // write before the matching brace lands inside the form.
 using (Html.BeginForm("SaveConfiguration", "Devices", FormMethod.Post, new { id = "PBXEditConfigurationFrom" }))
{

#line default
#line hidden
#nullable disable
            WriteLiteral(@"    <div class=""row"">
        <div class=""col-md-12"">
            <label for=""CrateTable"" class=""control-label""></label>
            <div class=""form-check"" style=""margin-top: 5px;"">
                ");
#nullable restore
#line 16 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
           // CheckBoxFor binds to the CrateTable property and emits the checkbox together with a
           // hidden input, so an unchecked box still posts false when the form is sent.
           Write(Html.CheckBoxFor(model => model.CrateTable, new { style = "hidden" }));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                <label class=""switch"" for=""CrateTable"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                <span style=""margin-left:5px; vertical-align: middle"">");
#nullable restore
#line 18 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
                                                               Write(Resources.Resource.SaveAllFields);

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
#line 22 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
                                                                                                  // This button has type button, so it does not submit
                                                                                                  // the form itself; its onclick hands the button to
                                                                                                  // SendConfiguration, and data-dismiss closes the
                                                                                                  // enclosing modal.
                                                                                                  Write(Resources.Resource.Save);

#line default
#line hidden
#nullable disable
            WriteLiteral("</button>\r\n                <button type=\"button\" data-dismiss=\"modal\" class=\"btn btn-default\">");
#nullable restore
#line 23 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
                                                                             Write(Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
            // The row markup is closed here, before the using block ends, so the closing form tag
            // follows the last div.
            WriteLiteral("</button>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
#nullable restore
#line 26 "/Views/Devices/Configurations/CDRFormatASBCE.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
        /// <summary>
        /// The RazorInject properties are filled by dependency injection when the page is
        /// activated; ExecuteAsync uses only Html.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<global::QuataRo.Tariscope.Parser.CDRFormatASBCE> Html { get; private set; }
    }
}
#pragma warning restore 1591
