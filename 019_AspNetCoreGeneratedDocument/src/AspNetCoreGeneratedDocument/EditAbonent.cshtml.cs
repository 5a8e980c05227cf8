/*
 * Renders the page for editing a QuataRo.Tariscope.DAL.Abonent model as a Razor page class, tied
 * by SHA-256 checksums to /Views/Subscribers/EditAbonent.cshtml and /Views/_ViewImports.cshtml.
 * Static read-only tag helper attributes hold constant values that every render shares.
 * Per-instance fields hold the tag helper state for one render: the runner, an execution context,
 * a scope manager built on first use, and one field per helper type. Two private methods write
 * fixed markup blocks containing localized Resource strings to the page output. The injected
 * properties are filled by MVC before the page runs, and missing-XML-doc warning 1591 is silenced
 * for the whole file.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System.Threading.Tasks;
    using System.Security.Claims;
    using QuataRo.Tariscope.WebAdministration.Resources;
    
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"ff33e85b8c1883f527cfa53cc7554bba0ce70aefc27030909fa540d24cb200d3", @"/Views/Subscribers/EditAbonent.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_Subscribers_EditAbonent : Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.DAL.Abonent>
    {
        /// <summary>
        /// The rel and href values are wrapped in HtmlString, so they are written exactly as given
        /// and are not HTML-encoded. Every other attribute value below is a plain string. All of
        /// these fields are static readonly, so a single instance serves every render of the page
        /// and must not be mutated.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_0 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("rel", new Microsoft.AspNetCore.Html.HtmlString("stylesheet"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The path starts with ~/, and the UrlResolutionTagHelper declared in a field below
        /// resolves that against the application's base path. The ?1 suffix stays in the URL that
        /// is written out.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_1 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("href", new Microsoft.AspNetCore.Html.HtmlString("~/css/DestinationImportWizard.css?1"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Each modal-id value is handed to a tag helper exactly as spelled, so renaming one
        /// changes the identifier that helper receives. It must still match every other place that
        /// uses the same identifier.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_2 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "abonentSavedModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// The button-*-dismis attributes all carry the value modal. The button-*-type attributes
        /// carry words such as default, success, info, warning and danger. Both kinds are bound by
        /// these exact attribute names.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_3 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_4 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-type", "default", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_5 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "abonentSavedWithErrorModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_6 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "chargeBundleModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_7 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "selectBundleModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_8 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "chargeBundle", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_9 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-type", "success", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_10 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "confirmDeac", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Each delete-confirm-id value (DeacConfirm, deleteDamageConfirm, deleteDocument,
        /// deleteSvcConfirm, confirmDeletePersonalCost) is a second identifier, kept separate from
        /// any modal-id value.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_11 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("delete-confirm-id", "DeacConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_12 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "newDamageModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_13 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "addDamage", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_14 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "deleteDamagemodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_15 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("delete-confirm-id", "deleteDamageConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_16 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "unsavedModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Values such as exitWithourSaving and confimrResetPersonalmodal are kept with their exact
        /// spelling, because the helpers and anything matching their output see only the string
        /// itself.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_17 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "exitWithourSaving", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_18 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-type", "info", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_19 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-right-type", "default", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_20 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-right-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_21 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "linkedCopyModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_22 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "btnCreateCopy", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_23 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "fileTypesmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_24 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-type", "default", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_25 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-dismis", "modal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_26 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "deleteDocumentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_27 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("delete-confirm-id", "deleteDocument", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_28 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "addDocumentmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// title-id values (documentAddEditTitle and editPcostTitle) supply an identifier for a
        /// dialog title, separate from the dialog's modal-id.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_29 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("title-id", "documentAddEditTitle", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_30 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "btnSaveDocument", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// button-left-disabled carries the literal value disabled, which is the usual form of an
        /// HTML boolean attribute.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_31 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-disabled", "disabled", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_32 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "replaceModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_33 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "replaceDocBtn", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// button-left-text holds the fixed word Replace rather than a Resource string. Unlike the
        /// headings written by the methods below, it is not localized.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_34 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-text", "Replace", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_35 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "subsSvcs", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_36 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "svcSave", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_37 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "deleteChargedService", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// error-id values (cannotDeleteSvc and cannotDeletePersonal) are a further identifier,
        /// alongside the delete-confirm-id values.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_38 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("error-id", "cannotDeleteSvc", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_39 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("delete-confirm-id", "deleteSvcConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_40 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "personalCostmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// message-id passes currentPersonalCost as one more identifier, distinct from the button
        /// and title ids.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_41 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("message-id", "currentPersonalCost", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_42 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "editPersonalCost", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// button-center-id and button-center-type are the center-button settings, set here to
        /// resetIndividualCost and warning.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_43 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-id", "resetIndividualCost", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_44 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-type", "warning", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_45 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "confimrResetPersonalmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_46 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "resetConfirm", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_47 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-type", "danger", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_48 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "persoanlCostHistoryLinemodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_49 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "deletePersonalCostmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_50 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("delete-confirm-id", "confirmDeletePersonalCost", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_51 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("error-id", "cannotDeletePersonal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_52 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "editPersonalCostmodal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_53 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("title-id", "editPcostTitle", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_54 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-left-id", "savePcost", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_55 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("modal-id", "BankAddressModal", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// prefix is the only attribute of its kind in this list, and it carries the value bank
        /// unchanged.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_56 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("prefix", "bank", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_57 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-id", "btnSaveBankAddress", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_58 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("button-center-type", "success", global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        #line hidden
        #pragma warning disable 0169
        /// <summary>
        /// This is a buffer for string values of bound tag helper attributes. CS0169 (field never
        /// used) is silenced around it because this page may never assign it.
        /// </summary>
        private string __tagHelperStringValueBuffer;
        #pragma warning restore 0169
        /// <summary>
        /// This field has no initializer, so it is null until rendering assigns the context of the
        /// tag helper element being processed.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        /// <summary>
        /// One TagHelperRunner is created per page instance. It initializes and then processes the
        /// tag helpers listed in an execution context.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        #pragma warning disable 0169
        /// <summary>
        /// This is the backing field for the lazily created scope manager and starts as null.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// This property exposes the scope manager. It creates the manager on first access and
        /// returns the same instance afterwards.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                // A null check builds the manager only once. There is no locking, so the property
                // relies on one page instance being used by one render at a time.
                if (__backed__tagHelperScopeManager == null)
                {
                    // The manager is wired to the page's StartTagHelperWritingScope and
                    // EndTagHelperWritingScope. This lets tag helper child content be captured
                    // into its own buffer instead of going straight to the page output.
                    __backed__tagHelperScopeManager = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// There is one field per tag helper type the page can use: the framework's
        /// UrlResolutionTagHelper and OptionTagHelper, then the application's dialog and address
        /// helpers. None has an initializer, so each stays null until assigned.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        private global::Microsoft.AspNetCore.Mvc.TagHelpers.OptionTagHelper __Microsoft_AspNetCore_Mvc_TagHelpers_OptionTagHelper;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.SuccessDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_SuccessDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.CustomContentDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_CustomContentDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.DeleteDialogTagHelper __QuataRo_Tariscope_WebAdministration_TagHelpers_DeleteDialogTagHelper;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.MessageDialog __QuataRo_Tariscope_WebAdministration_TagHelpers_MessageDialog;
        private global::QuataRo.Tariscope.WebAdministration.TagHelpers.AddressModal __QuataRo_Tariscope_WebAdministration_TagHelpers_AddressModal;
        #pragma warning restore 169
        #pragma warning disable 1998
        /// <summary>
        /// Writes the saved-with-errors content: a localized heading followed by an empty list with
        /// id SavingErros, to which this method adds no items. It is async with no await, so it
        /// completes synchronously, and warning CS1998 is disabled only around it.
        /// </summary>
        private async System.Threading.Tasks.Task WriteSavedWithErrorsContentAsync()
        {
            // WriteLiteral emits its text unchanged, including the CR-LF line breaks and
            // indentation.
            WriteLiteral("\r\n    <h4>");
            // Write HTML-encodes the Resource string before emitting it, unlike the WriteLiteral
            // calls around it.
            Write(Resource.ChangesSavedWithErrors);
            WriteLiteral("</h4>\r\n    <ul id=\"SavingErros\">\r\n    </ul>\r\n");
        }
        #pragma warning restore 1998
        #pragma warning disable 1998
        /// <summary>
        /// Writes the bundles section: a localized label, an add button, a deactivate button and an
        /// empty scrolling container with id bdlsTable. Like the method above, it has no await and
        /// returns an already completed task.
        /// </summary>
        private async System.Threading.Tasks.Task WriteBundlesContentAsync()
        {
            WriteLiteral("\r\n    <span class=\"inline\">\r\n        <label>");
            Write(Resource.BundlesCharged);
            // The add button gets data-name="Add" and a tooltip toggle in literal markup. Its
            // title is written separately so that its value can be encoded.
            WriteLiteral("</label>\r\n    </span>\r\n    <span id=\"btn-tools inline\">\r\n        <button id=\"btnAddBundle\" type=\"button\" class=\"btn btn-box-tool\" data-name=\"Add\" data-toggle=\"tooltip\"");
            // BeginWriteAttribute opens title with the prefix ' title="' and the suffix '"', and
            // the final 1 is the number of value parts before EndWriteAttribute. The numbers are
            // positions in the view source. The prefix starts at 33942 and is 8 characters long,
            // so the value starts at 33950. The value @Resource.Add is 13 characters, so the
            // suffix sits at 33950 + 13 = 33963.
            BeginWriteAttribute("title", " title=\"", 33942, "\"", 33963, 1);
            // The trailing false marks the value as non-literal, so Resource.Add is HTML-encoded
            // inside the attribute. The empty first argument means no text is written before the
            // value.
            WriteAttributeValue("", 33950, Resource.Add, 33950, 13, false);
            // EndWriteAttribute writes the closing quote, which completes the title attribute
            // before the next literal continues the tag.
            EndWriteAttribute();
            // The deactivate button is written with the disabled attribute, so it starts out
            // unusable. Nothing in this method enables it.
            WriteLiteral(">\r\n            <i class=\"fa fa-plus fa-lg\"></i>\r\n        </button>\r\n\r\n        <button id=\"btnDeactivate\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Delete\" data-toggle=\"tooltip\"");
            // The same layout applies here: 34157 + 8 = 34165 for the value, and
            // @Resource.BundleDeactivate is 26 characters, so 34165 + 26 = 34191 for the closing
            // quote.
            BeginWriteAttribute("title", " title=\"", 34157, "\"", 34191, 1);
            WriteAttributeValue("", 34165, Resource.BundleDeactivate, 34165, 26, false);
            EndWriteAttribute();
            // bdlsTable is written with no content. It is capped at 300px high with vertical
            // scrolling and pulled outward by negative side margins, and this method produces no
            // rows for it.
            WriteLiteral(">\r\n            <i class=\"fa fa-ban fa-lg\"></i>\r\n        </button>\r\n    </span>\r\n    <div id=\"bdlsTable\" style=\"overflow-y: auto; max-height: 300px; margin-left: -15px; margin-right: -14px;\" />\r\n");
        }
        #pragma warning restore 1998
        /// <summary>
        /// Properties marked RazorInject are set by the MVC page activator from the request's
        /// services before the page executes. Their private setters keep page code from replacing
        /// them.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        /// <summary>
        /// Url resolves and builds URLs for the current request.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        /// <summary>
        /// Component is the helper for invoking view components from the page.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        /// <summary>
        /// Json serializes values for output into the page.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        /// <summary>
        /// Html is typed to Abonent, the same model type as the page's base class, so
        /// expression-based helpers resolve against that model.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<QuataRo.Tariscope.DAL.Abonent> Html { get; private set; }
    }
}
#pragma warning restore 1591
