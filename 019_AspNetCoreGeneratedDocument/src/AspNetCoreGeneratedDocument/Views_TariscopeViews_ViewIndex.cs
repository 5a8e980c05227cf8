/*
 * Renders the TariscopeViews ViewIndex Razor page as a RazorPage typed to ViewModel, holding one
 * field per tag helper type its markup uses plus the state those helpers share while the page
 * renders. The two SHA-256 checksum attributes tie the class to its .cshtml source and to the
 * _ViewImports file. The tag helper scope manager is built lazily, on first read, from the page's
 * own writing-scope methods. Warning 1591 is disabled so members without XML documentation
 * comments raise no warning.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.Localization;
    #line 3 "/Views/TariscopeViews/ViewIndex.cshtml"

    #line default
    #line hidden
    using Microsoft.AspNetCore.Html;
    
    #line 1 "/Views/TariscopeViews/ViewIndex.cshtml"

    #line default
    #line hidden
    
    #line 2 "/Views/TariscopeViews/ViewIndex.cshtml"
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

    #line default
    #line hidden
    
    #line 4 "/Views/TariscopeViews/ViewIndex.cshtml"

    #line default
    #line hidden
    
    #line 5 "/Views/TariscopeViews/ViewIndex.cshtml"
    using QuataRo.Tariscope.WebAdministration.TagHelpers;

    #line default
    #line hidden
    
    #line 6 "/Views/TariscopeViews/ViewIndex.cshtml"
    using QuataRo.Tariscope.WebAdministration;

    #line default
    #line hidden
    
    #line 7 "/Views/TariscopeViews/ViewIndex.cshtml"

    #line default
    #line hidden
    
    #line 8 "/Views/TariscopeViews/ViewIndex.cshtml"

    #line default
#line hidden
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"3c1e0cdc8b3a98ffacc1a4c19379c012b02f8f8cd757e6c0bce73f03c0dfcfd0", @"/Views/TariscopeViews/ViewIndex.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_TariscopeViews_ViewIndex : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewModel>
    {
        /// <summary>
        /// Context of the tag helper element currently being rendered; null until assigned.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        private string __tagHelperStringValueBuffer;
        /// <summary>
        /// Backing store for the property below; stays null until that property is first read.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                // Builds the manager once per page instance and returns the same object on every
                // later read, so all tag helpers on the page share one scope stack.
                if (__backed__tagHelperScopeManager == null)
                {
                    // Both delegates come from RazorPage: the start method redirects output into a
                    // buffer so a tag helper's child content can be captured, and the end method
                    // restores the previous writer and returns what was buffered.
                    __backed__tagHelperScopeManager = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// Framework tag helpers used by the markup: URL resolution for paths starting with ~/,
        /// anchor links, and select options.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        private global::Microsoft.AspNetCore.Mvc.TagHelpers.AnchorTagHelper __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper;
        /// <summary>
        /// The application's own dialog tag helpers, one field per dialog kind: single input,
        /// container, error, custom content, delete, message and success.
        /// </summary>
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.OneInputDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_OneInputDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.ContainerDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_ContainerDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.ErrorDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_ErrorDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.CustomContentDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_CustomContentDialog;
        private global::Microsoft.AspNetCore.Mvc.TagHelpers.OptionTagHelper __Microsoft_AspNetCore_Mvc_TagHelpers_OptionTagHelper;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.DeleteDialogTagHelper __QuataRo_Tariscope_WebAdministration_TagHelpers_DeleteDialogTagHelper;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.MessageDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_MessageDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.SuccessDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_SuccessDialog;
    }
}
#pragma warning restore 1591
