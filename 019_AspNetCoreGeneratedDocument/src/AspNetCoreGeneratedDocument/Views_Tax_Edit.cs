/*
 * Renders an edit form for a TaxModel. Inside the form opened by Html.BeginForm it writes an
 * anti-forgery token, a hidden ID, four labelled text inputs and a submit button. The using block
 * disposes the form after the button, and disposing writes the closing form tag. The browser
 * requires FullName, ShortName and Percentage before submitting, while Code may be left blank.
 * Labels and placeholders come from Resource.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc.Rendering;

    ///<summary>
    ///Edit
    ///</summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"9b720d23ecc3e423141a81c0224be61da299c32d3da670220a5790950e6586c9", @"/Views/Tax/Edit.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Tax_Edit : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Models.TaxModel>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Writes the form top to bottom. The method never awaits anything.
        /// </summary>
        public override async System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n");
#nullable restore
#line 5 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
    // BeginForm with no arguments posts back to the current URL. Everything written inside the
    // using block falls within the form element.
    using (Html.BeginForm())
    {

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // Emits the hidden request verification token field, so the posted form carries it.
       Write(Html.AntiForgeryToken());

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                                    
#line default
#line hidden
#nullable disable
#nullable restore
#line 8 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // Round-trips the model's ID in a hidden field, so the posted values include it even though
       // it is not editable.
       Write(Html.HiddenFor(model => model.ID));

#line default
#line hidden
#nullable disable
            // The label's for value matches the id that TextBoxFor derives from the FullName
            // expression, so clicking the label focuses the input.
            WriteLiteral("    <div class=\"form-group required\">\r\n        <label for=\"FullName\" class=\"control-label\">");
#nullable restore
#line 10 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                                                     Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTableFullName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n        ");
#nullable restore
#line 11 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // Properties of the anonymous object become HTML attributes, with @class written as class.
       // required makes the browser block submission while the field is empty.
       Write(Html.TextBoxFor(model => model.FullName, new { @class = "form-control", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTablePlaceholderFullName, required = "required" }));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    </div>\r\n    <div class=\"form-group required\">\r\n        <label for=\"ShortName\" class=\"control-label\">");
#nullable restore
#line 13 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                                                      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTableShortName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n        ");
#nullable restore
#line 14 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // ShortName uses the same attribute set as FullName, including required.
       Write(Html.TextBoxFor(model => model.ShortName, new { @class = "form-control", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTablePlaceholderShortName, required = "required" }));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    </div>\r\n    <div class=\"form-group\">\r\n        <label for=\"Code\">");
#nullable restore
#line 16 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTableCode);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n        ");
#nullable restore
#line 17 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // Code has no required attribute, so an empty value can be submitted.
       Write(Html.TextBoxFor(model => model.Code, new { @class = "form-control", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTablePlaceholderCode }));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    </div>\r\n    <div class=\"form-group required\">\r\n        <label for=\"Percentage\" class=\"control-label\">");
#nullable restore
#line 19 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                                                       Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTablePercentage);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n        ");
#nullable restore
#line 20 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
       // Browser rules for Percentage: a number from 0 to 9999 in steps of 0.01. For example, 12.5
       // is accepted, while 12.345 and 10000 are rejected before posting. These are client-side
       // checks only.
       Write(Html.TextBoxFor(model => model.Percentage, new { @class = "form-control", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxTablePlaceholderPercentage, type = "number", step = "0.01", min = "0", max = "9999", required = "required" }));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    </div>\r\n    <div class=\"text-right\">\r\n        <button type=\"submit\" class=\"btn btn-success\">");
#nullable restore
#line 22 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
                                                      // The submit button text comes from Resource.Save.
                                                      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);

#line default
#line hidden
#nullable disable
            WriteLiteral("</button>\r\n    </div>\r\n");
#nullable restore
#line 24 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/Tax/Edit.cshtml"
    }

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
        /// <summary>
        /// These properties are set by the Razor page activator. Html is the helper the form code
        /// above relies on.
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
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<QuataRo.Tariscope.WebAdministration.Models.TaxModel> Html { get; private set; }
    }
}
#pragma warning restore 1591
