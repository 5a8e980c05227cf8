#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Razor.TagHelpers;
    #line hidden
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Models;
    using System;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.TagHelpers;
#nullable restore
    using Microsoft.AspNetCore.Mvc.ModelBinding;
#nullable disable
    internal sealed partial class Views_Subscribers_Index : Microsoft.AspNetCore.Mvc.Razor.RazorPage<dynamic>
    {
        /// <summary>
        /// Marked for Razor injection, so the page activator assigns this and the other four helper
        /// properties after it creates the page and before rendering. The private setters keep page
        /// code from replacing them.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        /// <summary>
        /// URL helper available to page code for building links. The asp-controller and asp-action
        /// attributes below are handled by tag helpers rather than by this property.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        /// <summary>
        /// Helper for invoking view components from the page.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        /// <summary>
        /// Helper that serializes values to JSON for embedding in the page.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Typed to dynamic to match the page's RazorPage&lt;dynamic&gt; base, so the model has no
        /// compile-time shape and member access on it is checked only at run time.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<dynamic> Html { get; private set; }
        /// <summary>
        /// Wrapping the value in HtmlString makes it go into the markup as written, without HTML
        /// encoding. DoubleQuotes sets the quote style. Because the field is static readonly, one
        /// attribute object is shared by all renders of this page.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_0 = new TagHelperAttribute("rel", new global::Microsoft.AspNetCore.Html.HtmlString("stylesheet"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The leading tilde marks an application-relative path. The URL-resolution tag helper
        /// turns "~/" into a path under the application's base, so the link still works when the
        /// site is hosted below the root.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_1 = new TagHelperAttribute("href", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/select2/css/select2-bootstrap.min.css"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Script path for select2, resolved through the same "~/" rule as the stylesheet above.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_2 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/select2/js/select2.min.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The TreeGrid stylesheet, paired with the two TreeGrid scripts that follow.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_3 = new TagHelperAttribute("href", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/TreeGrid/css/jquery.treegrid.css"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// A type attribute for script elements. One shared instance can be added to any number of
        /// script tags.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_4 = new TagHelperAttribute("type", new global::Microsoft.AspNetCore.Html.HtmlString("text/javascript"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Core TreeGrid script. The bootstrap3 variant on the next line is a separate file.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_5 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/TreeGrid/js/jquery.treegrid.min.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_6 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/TreeGrid/js/jquery.treegrid.bootstrap3.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The version number is part of the folder path, so moving the library to another folder
        /// means changing this path and the script path on the next line together.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_7 = new TagHelperAttribute("href", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/Clusterize.js-0.18.0/clusterize.css"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_8 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/lib/Clusterize.js-0.18.0/clusterize.min.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The moment script is listed next to the date-time picker script, and both live under the
        /// same bootstrap-datetimepicker folder.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_9 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/js/bootstrap-datetimepicker/moment/moment-with-locales.min.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_10 = new TagHelperAttribute("src", new global::Microsoft.AspNetCore.Html.HtmlString("~/js/bootstrap-datetimepicker/js/bootstrap-datetimepicker.min.js"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Unlike the HtmlString values above, this value is a plain string. Tag helper inputs such
        /// as asp-controller and asp-action take their values as strings, and the anchor tag helper
        /// uses them to build the link URL.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_11 = new TagHelperAttribute("asp-controller", "Home", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// A single asp-action instance with the value Index. Since it is static, the same object
        /// can go with more than one controller attribute.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_12 = new TagHelperAttribute("asp-action", "Index", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Second controller target, used for links that go to the CommunicationNodes controller.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_13 = new TagHelperAttribute("asp-controller", "CommunicationNodes", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// From here on, the values are the ids and options of the page's modal dialogs. Each id is
        /// written exactly as spelled, including "addDepartmnetmodal", so anything that looks the
        /// element up by id must use the same spelling.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_14 = new TagHelperAttribute("modal-id", "addDepartmnetmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Id of the confirm button in the add-department dialog.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_15 = new TagHelperAttribute("success-button-id", "saveNewDepartment", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Error element id for the add-department dialog, kept with its spelling
        /// "emotyDepartmentName".
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_16 = new TagHelperAttribute("error-id", "emotyDepartmentName", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Id of the input field in the add-department dialog.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_17 = new TagHelperAttribute("input-id", "newdepartmentName", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The add-abonent dialog uses the same four settings as the add-department dialog, each
        /// with its own ids so the two dialogs do not clash in one page.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_18 = new TagHelperAttribute("modal-id", "addAbonentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_19 = new TagHelperAttribute("success-button-id", "saveNewAbonent", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Error id spelled "emotyAbonentName", matching the pattern of the department error id.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_20 = new TagHelperAttribute("error-id", "emotyAbonentName", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_21 = new TagHelperAttribute("input-id", "newabonentName", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The licence dialog is the only one here that sets a left, a center and a right button.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_22 = new TagHelperAttribute("modal-id", "licenceModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Button types such as info, default and success are passed as plain strings to the modal
        /// tag helper.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_23 = new TagHelperAttribute("button-left-type", "info", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_24 = new TagHelperAttribute("button-left-id", "openBuyPage", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The dismiss value modal is given to the left button here, and to the right button on the
        /// licence dialog and the center button in later dialogs.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_25 = new TagHelperAttribute("button-left-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_26 = new TagHelperAttribute("button-center-id", "licenseDetails", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_27 = new TagHelperAttribute("button-center-type", "default", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The right button of the licence dialog takes the same dismiss value as the left one.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_28 = new TagHelperAttribute("button-right-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_29 = new TagHelperAttribute("button-right-type", "default", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The delete dialogs set a delete-confirm-id and an error-id instead of the button-id
        /// settings used by the other dialogs.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_30 = new TagHelperAttribute("modal-id", "deleteAbonentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_31 = new TagHelperAttribute("delete-confirm-id", "deleteAbonentConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_32 = new TagHelperAttribute("error-id", "cannotDeleteAbonent", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Department delete dialog. Its error id is spelled "rootDepartmnetError".
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_33 = new TagHelperAttribute("modal-id", "deleteDepartmentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_34 = new TagHelperAttribute("delete-confirm-id", "deleteDepartmentConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_35 = new TagHelperAttribute("error-id", "rootDepartmnetError", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// This dialog sets a message-id, whose value "saveWebsettingsMessage" is written as given.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_36 = new TagHelperAttribute("modal-id", "emailExistmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_37 = new TagHelperAttribute("message-id", "saveWebsettingsMessage", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Dialog for choosing a department before an import.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_38 = new TagHelperAttribute("modal-id", "selectDepartmentForImportmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Three value attributes, "0", "1" and "2", held as plain strings like the other tag
        /// helper inputs. Each is a separate instance so each element gets its own value.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_39 = new TagHelperAttribute("value", "0", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_40 = new TagHelperAttribute("value", "1", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_41 = new TagHelperAttribute("value", "2", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// View-type dialog. Its center button uses the success type declared on the next line.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_42 = new TagHelperAttribute("modal-id", "setViewTypemodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_43 = new TagHelperAttribute("button-center-type", "success", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_44 = new TagHelperAttribute("button-center-id", "setViewTypebtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The view-display dialog reuses the success center-button type and gives the button its
        /// own id.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_45 = new TagHelperAttribute("modal-id", "setViewDisplaymodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_46 = new TagHelperAttribute("button-center-id", "setViewDisplaybtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Edit-department dialog with a center save button.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_47 = new TagHelperAttribute("modal-id", "editDepartmentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_48 = new TagHelperAttribute("button-center-id", "saveDepartmentbtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// A second department dialog, this one for heads, with its own save button id.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_49 = new TagHelperAttribute("modal-id", "editDepartmentHeadsmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_50 = new TagHelperAttribute("button-center-id", "saveDepartmentHeadsbtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Disconnect dialog with a left confirm button of type success and a center dismiss
        /// button.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_51 = new TagHelperAttribute("modal-id", "disconnectAbonentModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_52 = new TagHelperAttribute("button-left-id", "confirmDisconnectAbonent", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_53 = new TagHelperAttribute("button-left-type", "success", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Makes the center button dismiss the dialog. It is shared by the dialogs that put their
        /// confirm action on the left button.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_54 = new TagHelperAttribute("button-center-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The make-public and make-non-public dialogs differ only in their modal and
        /// confirm-button ids.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_55 = new TagHelperAttribute("modal-id", "makePublicModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_56 = new TagHelperAttribute("button-left-id", "confirmMakePublic", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_57 = new TagHelperAttribute("modal-id", "makeNonPublicModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_58 = new TagHelperAttribute("button-left-id", "confirmMakeNonPublic", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Password-generation dialogs for abonents and for a department, each with a left confirm
        /// button. The department ids are spelled "Depratment".
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_59 = new TagHelperAttribute("modal-id", "generatePasswordForAbonentsmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_60 = new TagHelperAttribute("button-left-id", "confirmPasswordForAbonents", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_61 = new TagHelperAttribute("modal-id", "generatePasswordForDepratmentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_62 = new TagHelperAttribute("button-left-id", "confirmPasswordForDepratment", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Dialog that shows a message after passwords are generated, identified by the message id
        /// on the next line.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_63 = new TagHelperAttribute("modal-id", "passwordGeneratedmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_64 = new TagHelperAttribute("message-id", "passwordGeneratedmessage", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Three rate plan dialogs, for add, replace current and replace selected. Each has its own
        /// modal id and center button id.
        /// </summary>
        private static readonly TagHelperAttribute __tagHelperAttribute_65 = new TagHelperAttribute("modal-id", "addRatePlanModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_66 = new TagHelperAttribute("button-center-id", "addRatePlanBtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_67 = new TagHelperAttribute("modal-id", "replaceCurrentRatePlanModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_68 = new TagHelperAttribute("button-center-id", "replaceCurrentRatePlanBtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_69 = new TagHelperAttribute("modal-id", "replaceSelectedRatePlanModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly TagHelperAttribute __tagHelperAttribute_70 = new TagHelperAttribute("button-center-id", "replaceSelectedRatePlanBtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        #line hidden
        /// <summary>
        /// An instance field rather than a static one, so each page object gets its own runner. The
        /// runner initializes and then processes the tag helpers of each element, so state from one
        /// render does not carry into another.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
    }
}
#pragma warning restore 1591
