/*
 * Writes the form markup for six subscriber editor sections: service bundle, damage, linked
 * subscriber, document types, document and service. Each method streams fixed HTML with
 * WriteLiteral and localized captions with Write, and builds attributes with BeginWriteAttribute,
 * WriteAttributeValue and EndWriteAttribute. The model is read only by the two damage date inputs.
 * Every other field starts empty or with a fixed default, and each select is written without
 * options. The methods keep no state of their own, so their output lands wherever the caller has
 * opened a container before calling them.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using System;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    #nullable restore
    #line 1 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 2 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 3 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 4 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.DAL;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 5 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 6 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 7 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.AspNetCore.Mvc.ModelBinding;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 9 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Resources;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 10 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.SureTax;

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 11 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
    #nullable disable
    #nullable restore
    #line 12 "C:\QuataRo\Tariscope\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
    #nullable disable
    internal sealed partial class Views_Subscribers_EditAbonent : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.DAL.Abonent>
    {
        /// <summary>
        /// Writes the bundle form: a bundle container, an extension select, optional From and To
        /// dates each behind a switch, and a description box. The method contains no await, so it
        /// runs to completion synchronously and returns a Task that has already finished.
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderBundleSectionAsync()
        {
            WriteLiteral("\r\n    <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Bundles);
            // The bundle container and the dnsSource select are written empty, with only ids, a
            // 300px scroll limit and layout styles. Nothing here fills them, so rows and options
            // must come from whatever later finds them by id.
            WriteLiteral("</label>\r\n    <div id=\"bdlsTableSelect\" class=\"form-group\" style=\"overflow-y: auto; max-height: 300px;  margin-left: -15px; margin-right: -14px;\" />\r\n\r\n    <div class=\"form-group\">\r\n        <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ExtensionIP);
            WriteLiteral("</label>\r\n        <select id=\"dnsSource\" class=\"form-control\"> </select>\r\n    </div>\r\n\r\n    <div class=\"form-group\">\r\n        <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.From);
            // The checkbox is hidden, and the switch label is tied to it through for, so a click
            // on the label still toggles the box. The label's for and the checkbox id must stay
            // equal, or the switch stops working.
            WriteLiteral("</label>\r\n        <table width=\"100%\">\r\n            <tr>\r\n                <td>\r\n                    <div class=\"form-check\">\r\n                        <input id=\"SvcBundleFromEnabled\" type=\"checkbox\" hidden />\r\n                        <label class=\"switch\" for=\"SvcBundleFromEnabled\" style=\"left: 50%;  top: 50%; transform: translate(-50%,10%);\"></label>\r\n                    </div>\r\n                </td>\r\n                <td>\r\n                    <div class=\"input-group date\" id=\"datetimepickerSvcBundleFrom\">\r\n                        <input id=\"datetimepickerSvcBundleFromValue\" type=\"text\"");
            // A count of 1 defers the placeholder prefix until the value arrives. If the resource
            // string is null, the whole placeholder attribute is left out instead of being written
            // empty. The numeric arguments are source positions and lengths, and they do not
            // change the markup.
            BeginWriteAttribute("placeholder", " placeholder=\"", 35841, "\"", 35881, 1);
#nullable restore
#line 138 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
// isLiteral is false, so the localized text is HTML-encoded before it goes between the quotes.
WriteAttributeValue("", 35855, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsStartDate, 35855, 26, false);

#line default
#line hidden
#nullable disable
            // Writes the closing quote. It writes nothing if a null value suppressed the
            // attribute.
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control input-sm\"");
            // A count of 0 writes the prefix at once, and EndWriteAttribute closes it, so this
            // input always starts with an explicit value="".
            BeginWriteAttribute("value", " value=\"", 35921, "\"", 35929, 0);
            EndWriteAttribute();
            WriteLiteral(" />\r\n                        <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n                    </div>\r\n                </td>\r\n            </tr>\r\n        </table>\r\n    </div>\r\n\r\n    <div class=\"form-group\">\r\n        <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.To);
            // The To group repeats the From layout with its own checkbox and picker ids. The
            // damage and service sections use the same pattern with other prefixes, so every one
            // of these ids must stay unique across the page.
            WriteLiteral("</label>\r\n        <table width=\"100%\">\r\n            <tr>\r\n                <td>\r\n                    <div class=\"form-check\">\r\n                        <input id=\"SvcBundleToEnabled\" type=\"checkbox\" hidden />\r\n                        <label class=\"switch\" for=\"SvcBundleToEnabled\" style=\"left: 50%;  top: 50%; transform: translate(-50%,10%);\"></label>\r\n                    </div>\r\n                </td>\r\n                <td>\r\n                    <div class=\"input-group date\" id=\"datetimepickerSvcBundleTo\">\r\n                        <input id=\"datetimepickerSvcBundleToValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 36798, "\"", 36836, 1);
#nullable restore
#line 153 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 36812, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsEndDate, 36812, 24, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control input-sm\"");
            BeginWriteAttribute("value", " value=\"", 36876, "\"", 36884, 0);
            EndWriteAttribute();
            WriteLiteral(" />\r\n                        <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n                    </div>\r\n                </td>\r\n            </tr>\r\n        </table>\r\n    </div>\r\n\r\n    <div class=\"form-group\">\r\n        <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Description);
            // descSource is the bundle description field. Its placeholder is built as an attribute
            // inside the opening tag.
            WriteLiteral("</label>\r\n        <textarea id=\"descSource\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 37241, "\"", 37308, 1);
#nullable restore
#line 162 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 37255, QuataRo.Tariscope.WebAdministration.Resources.Resource.CustomerServicesTableDescriptionPlaseholder, 37255, 53, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // The placeholder is finished before the > that closes the textarea's opening tag, so
            // the textarea body starts empty.
            WriteLiteral("></textarea>\r\n    </div>\r\n");
        }
        /// <summary>
        /// Writes the damage form: a hidden damage id, an extension select, From and To pickers and
        /// a description. This is the one section that reads Model, so a null Model throws here as
        /// well.
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderDamageSectionAsync()
        {
            // damageID is a text input carrying the hidden attribute and an explicit empty value.
            // Being hidden does not stop a script or a form from reading or setting it.
            WriteLiteral("\r\n    <div class=\"row\">\r\n        <input id=\"damageID\" type=\"text\"");
            BeginWriteAttribute("value", " value=\"", 38184, "\"", 38192, 0);
            EndWriteAttribute();
            WriteLiteral(" hidden />\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ExtensionIP);
            WriteLiteral("</label>\r\n            <select id=\"damageDns\" class=\"form-control\"></select>\r\n        </div>\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.From);
            WriteLiteral("</label>\r\n            <div class=\"input-group date\" id=\"datetimepickerDMGFrom\">\r\n                <input id=\"datetimepickerDMGFromValue\" type=\"text\"");
            // Both damage date inputs use the DBCallsEndDate text as their placeholder.
            BeginWriteAttribute("placeholder", " placeholder=\"", 38605, "\"", 38643, 1);
#nullable restore
#line 173 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 38619, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsEndDate, 38619, 24, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control\"");
            // This value attribute has a count of 1. If ContractDate is null, the value attribute
            // is dropped entirely, so the input carries no value at all instead of value="".
            BeginWriteAttribute("value", " value=\"", 38674, "\"", 38701, 1);
#nullable restore
#line 173 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
// The contract date is written through its default string conversion and HTML-encoded. The To
// picker below reads the same value, so both ends start on the contract date, for example the same
// day in From and To.
WriteAttributeValue("", 38682, Model.ContractDate, 38682, 19, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n                <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n            </div>\r\n        </div>\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.To);
            WriteLiteral("</label>\r\n            <div class=\"input-group date\" id=\"datetimepickerDMGTo\">\r\n                <input id=\"datetimepickerDMGToValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 39071, "\"", 39109, 1);
#nullable restore
#line 180 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 39085, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsEndDate, 39085, 24, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control\"");
            BeginWriteAttribute("value", " value=\"", 39140, "\"", 39167, 1);
#nullable restore
#line 180 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
// The same ContractDate rule applies here: a null value removes the attribute rather than writing
// it empty.
WriteAttributeValue("", 39148, Model.ContractDate, 39148, 19, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n                <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n            </div>\r\n        </div>\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Description);
            // dmgDescription carries input-sm, unlike the bundle description textarea.
            WriteLiteral("</label>\r\n            <textarea id=\"dmgDescription\" class=\"form-control input-sm\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 39485, "\"", 39552, 1);
#nullable restore
#line 188 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 39499, QuataRo.Tariscope.WebAdministration.Resources.Resource.CustomerServicesTableDescriptionPlaseholder, 39499, 53, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral("></textarea>\r\n        </div>\r\n    </div>\r\n");
        }
        /// <summary>
        /// Writes the linked-subscriber form: one date picker and a TransferBalance switch. The
        /// date input has no value attribute at all, while the bundle and service pickers carry
        /// value="".
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderLinkedSectionAsync()
        {
            WriteLiteral("\r\n    <div class=\"row\">\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.LinkedDate);
            WriteLiteral("</label>\r\n            <div class=\"input-group date\" id=\"datetimepickerLinked\">\r\n                <input id=\"datetimepickerLinkedValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 40905, "\"", 40943, 1);
#nullable restore
#line 196 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 40919, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsEndDate, 40919, 24, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // The checkbox is the one input in this section with a name, so only it would be
            // posted by an ordinary form submit. An unchecked checkbox is not posted at all. Its
            // id and name are spelled TransfferBalanceLinked, and the label's for must match that
            // spelling.
            WriteLiteral(" readonly class=\"form-control\" />\r\n                <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n            </div>\r\n        </div>\r\n        <div class=\"form-group col-md-12\">\r\n            <div class=\"form-check\" style=\"margin-top:5px;\">\r\n                <input id=\"TransfferBalanceLinked\" type=\"checkbox\" name=\"TransfferBalanceLinked\" hidden />\r\n                <label class=\"switch\" for=\"TransfferBalanceLinked\" style=\"margin-bottom: 0; margin-top: 0;\"></label>\r\n                <span style=\"margin-left:5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TransferBalance);
            WriteLiteral("</span>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
        }
        /// <summary>
        /// Writes a three-tab editor for document types: Add, Edit (rename) and Delete. Each tab
        /// pairs an input or select with an action button that starts hidden, plus success and
        /// error lines that also start hidden.
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderDocTypesSectionAsync()
        {
            // Each tab link's href names the pane it shows: #10, #11 and #12 match the pane ids
            // below. The li and pane marked active make Add the tab shown first. Changing an href
            // without its pane id leaves a tab that opens nothing.
            WriteLiteral("\r\n    <div id=\"exTab\">\r\n        <ul class=\"nav nav-tabs\">\r\n            <li class=\"active\">\r\n                <a href=\"#10\" data-toggle=\"tab\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Add);
            WriteLiteral("</a>\r\n            </li>\r\n            <li>\r\n                <a href=\"#11\" data-toggle=\"tab\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Edit);
            // Only the Delete tab caption is colored, and that color comes from an inline style.
            WriteLiteral("</a>\r\n            </li>\r\n            <li>\r\n                <a href=\"#12\" data-toggle=\"tab\" style=\"color: red;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Delete);
            WriteLiteral("</a>\r\n            </li>\r\n        </ul>\r\n        <div class=\"tab-content\">\r\n            <div class=\"tab-pane active\" id=\"10\">\r\n                <!--TAB 1 (add)-->\r\n                <div class=\"col-md-12\">\r\n                    <div class=\"form-group\">\r\n                        <label for=\"Name\" class=\"control-label\" style=\"padding-bottom: 5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Type);
            // Each notice pairs a bold title with a detail text. fileTypeEmpty uses the
            // CurrencyRateCaution resource as its title, as other warnings in this file do, so
            // editing that resource changes all of those captions.
            WriteLiteral("</label>\r\n                        <p id=\"fileTypeEmpty\" class=\"text-danger\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TypeEmpty);
            WriteLiteral("</p>\r\n                        <p id=\"typeAdded\" class=\"text-success\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SuccessTitle);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NewDocType);
            WriteLiteral("</p>\r\n                        <div class=\"input-group col-md-12\">\r\n                            <input id=\"AddNewType\" class=\"form-control\" type=\"text\"");
            BeginWriteAttribute("value", " value=\"", 43057, "\"", 43065, 0);
            EndWriteAttribute();
            // Two attributes follow one another here, each with its own Begin and End pair. value
            // is forced empty, and the placeholder is dropped if TypePlaceholder is null.
            BeginWriteAttribute("placeholder", " placeholder=\"", 43066, "\"", 43105, 1);
#nullable restore
#line 219 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 43080, QuataRo.Tariscope.WebAdministration.Resources.Resource.TypePlaceholder, 43080, 25, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // btnAddNewtype starts hidden and also carries the disDiv class. Removing the hidden
            // attribute alone leaves that class in place.
            WriteLiteral(" />\r\n                            <span id=\"btnAddNewtype\" hidden class=\"input-group-addon btn disDiv\">\r\n                                <i class=\"fa fa-plus\"></i>\r\n                                ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Add);
            WriteLiteral("\r\n                            </span>\r\n                        </div>\r\n\r\n                    </div>\r\n\r\n                    <div class=\"form-group\">\r\n                        <strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Existing);
            // AlreadyExistedFileTypes is written empty, so the Existing caption shows no types
            // until something fills the span.
            WriteLiteral(":</strong> <span id=\"AlreadyExistedFileTypes\"></span>\r\n                    </div>\r\n                </div>\r\n            </div>\r\n            <div class=\"tab-pane\" id=\"11\">\r\n                <!--TAB 2 (edit)-->\r\n                <div class=\"col-md-12\">\r\n                    <div class=\"form-group\">\r\n                        <label for=\"Name\" class=\"control-label\" style=\"padding-bottom: 5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SelectType);
            WriteLiteral("</label>\r\n                        <p id=\"fileTypeRenamed\" class=\"text-success\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SuccessTitle);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.RenameDocType);
            // typesForEditing has no options, and btnEdittype starts hidden, so the Edit tab has
            // nothing to act on at first.
            WriteLiteral("</p>\r\n                        <div class=\"input-group col-md-12\">\r\n                            <select id=\"typesForEditing\" class=\"form-control\"></select>\r\n                            <span id=\"btnEdittype\" hidden class=\"input-group-addon btn\">\r\n                                <i class=\"fa fa-edit\"></i>\r\n                                ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Rename);
            // The rename block is hidden with inline display:none rather than the hidden
            // attribute. Showing it means changing that style, and removing an attribute has no
            // effect.
            WriteLiteral("\r\n                            </span>\r\n                        </div>\r\n                    </div>\r\n                    <div id=\"sectionforRenameType\" class=\"form-group\" style=\"display: none;\">\r\n                        <label for=\"Name\" class=\"control-label\" style=\"padding-bottom: 5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Type);
            WriteLiteral("</label>\r\n                        <p id=\"fileTypeDontRenamed\" class=\"text-danger\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TypeEmpty);
            // RenameFileType is posted under the name NewGroup, not under its id. It is the only
            // named input in this tab set.
            WriteLiteral("</p>\r\n                        <div class=\"input-group col-md-12\">\r\n                            <input id=\"RenameFileType\" class=\"form-control\" type=\"text\" name=\"NewGroup\"");
            BeginWriteAttribute("value", " value=\"", 45051, "\"", 45059, 0);
            EndWriteAttribute();
            BeginWriteAttribute("placeholder", " placeholder=\"", 45060, "\"", 45099, 1);
#nullable restore
#line 240 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 45074, QuataRo.Tariscope.WebAdministration.Resources.Resource.TypePlaceholder, 45074, 25, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n                            <span id=\"btnRenametype\" hidden class=\"input-group-addon btn\">\r\n                                <i class=\"fa fa-save\"></i>\r\n                                ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);
            WriteLiteral("\r\n                            </span>\r\n                        </div>\r\n                    </div>\r\n                </div>\r\n\r\n            </div>\r\n            <div class=\"tab-pane\" id=\"12\">\r\n                <!--TAB 3 (delete)-->\r\n                <div class=\"col-md-12\">\r\n                    <div class=\"form-group\">\r\n                        <label for=\"Name\" class=\"control-label\" style=\"padding-bottom: 5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SelectType);
            // The Delete tab writes both an error line and a success line, and both start hidden,
            // so one of them must be un-hidden to report a result.
            WriteLiteral("</label>\r\n                        <p id=\"fileTypeDontDeleted\" class=\"text-danger\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DeleteDocTypeError);
            WriteLiteral("</p>\r\n                        <p id=\"fileTypeDeleted\" class=\"text-success\" hidden><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SuccessTitle);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DeleteDocType);
            WriteLiteral("</p>\r\n                        <div class=\"input-group col-md-12\">\r\n                            <select id=\"typesForDelete\" class=\"form-control\"></select>\r\n                            <span id=\"btnDeletetype\" hidden class=\"input-group-addon btn\">\r\n                                <i class=\"fa fa-trash\"></i>\r\n                                ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Delete);
            WriteLiteral("\r\n                            </span>\r\n                        </div>\r\n                    </div>\r\n                </div>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
        }
        /// <summary>
        /// Writes the document form: a file chooser, a cancel-edit panel, type select, number,
        /// creation date, attributes, description and a visibility switch. Unlike most notices in
        /// this file, the cancel panel is written without hidden, so it shows as soon as the page
        /// renders.
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderDocumentSectionAsync()
        {
            // The file input has no name and no accept filter. It does not limit file types, and
            // it is not posted under a field name on its own.
            WriteLiteral("\r\n    <div class=\"row\">\r\n        <div class=\"col-md-12 form-group\">\r\n            <div class='file-input'>\r\n                <input id=\"NewDocFileInput\" type='file'>\r\n                <span class='button'>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Choose);
            // inputDesc starts with the NoSelectFile text. The data-js-label attribute is a bare
            // marker with no value.
            WriteLiteral("</span>\r\n                <span id=\"inputDesc\" class='label' data-js-label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NoSelectFile);
            // position: fixed takes the warning out of the panel's flow and pins it to the
            // viewport, not to the panel.
            WriteLiteral("</span>\r\n            </div>\r\n        </div>\r\n\r\n        <div id=\"cancelEditSection\" class=\"col-md-12 form-group\">\r\n            <div class=\"panel panel-default\">\r\n                <div class=\"panel-body\">\r\n                    <p class=\"text-danger\" style=\"position: fixed;\"><strong>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);
            WriteLiteral("</strong> ");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.FileWillUpdated);
            WriteLiteral("</p>\r\n                    <div class=\"text-right\">\r\n                        <input id=\"cancelEditFileBtn\" type=\"button\"");
            // If the Cancel resource is null, this value attribute is dropped, and the button
            // renders with no caption.
            BeginWriteAttribute("value", " value=\"", 48017, "\"", 48041, 1);
#nullable restore
#line 277 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 48025, QuataRo.Tariscope.WebAdministration.Resources.Resource.Cancel, 48025, 16, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" class=\"btn btn-default\" />\r\n                    </div>\r\n                </div>\r\n            </div>\r\n        </div>\r\n\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Type);
            WriteLiteral("</label>\r\n            <select id=\"docTypeSelect\" class=\"form-control\"></select>\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Number);
            WriteLiteral("</label>\r\n            <input id=\"docNumber\" type=\"text\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 48491, "\"", 48532, 1);
#nullable restore
#line 289 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 48505, QuataRo.Tariscope.WebAdministration.Resources.Resource.NumberPlaceholder, 48505, 27, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            // The creation date field reuses the DBInfoTableSQLCreated caption, so changing that
            // resource changes this label too.
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DBInfoTableSQLCreated);
            WriteLiteral("</label>\r\n            <div class=\"input-group date\" id=\"datetimepickerDoc\">\r\n                <input id=\"datetimepickerDocValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 48788, "\"", 48828, 1);
#nullable restore
#line 294 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 48802, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsStartDate, 48802, 26, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control\" />\r\n                <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n            </div>\r\n        </div>\r\n\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Attributes);
            WriteLiteral("</label>\r\n            <input id=\"docAttr\" type=\"text\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 49170, "\"", 49224, 1);
#nullable restore
#line 299 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
// The attributes field uses the RatePlanesPlaceholderAttribute text as its placeholder, so edits
// to that resource show up here as well.
WriteAttributeValue("", 49184, QuataRo.Tariscope.WebAdministration.Resources.Resource.RatePlanesPlaceholderAttribute, 49184, 40, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n        </div>\r\n\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Description);
            WriteLiteral("</label>\r\n            <textarea id=\"docDescr\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 49398, "\"", 49465, 1);
#nullable restore
#line 304 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 49412, QuataRo.Tariscope.WebAdministration.Resources.Resource.CustomerServicesTableDescriptionPlaseholder, 49412, 53, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // The AbonentDocAccess checkbox uses hidden="hidden" and the class CB. Its switch
            // label also has its own id, switchAbonentDocAccess, which the other switches in this
            // file lack.
            WriteLiteral("></textarea>\r\n        </div>\r\n        <div class=\"col-md-12 form-group\">\r\n            <div class=\"button-group\">\r\n                <input class=\"CB\" type=\"checkbox\" hidden=\"hidden\" id=\"AbonentDocAccess\">\r\n                <label id=\"switchAbonentDocAccess\" class=\"switch\" for=\"AbonentDocAccess\" style=\"margin-bottom: 1px;\"></label>\r\n                <span style=\"margin-left:5px;\">");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.JobVisisbleToSubs);
            WriteLiteral("</span>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
        }
        /// <summary>
        /// Writes the service form: service select, quantity, extension select, description and
        /// optional From and To dates. The date part follows the same switch-and-picker pattern as
        /// the bundle section, with Svc ids in place of SvcBundle ids.
        /// </summary>
        private async global::System.Threading.Tasks.Task RenderServiceSectionAsync()
        {
            WriteLiteral("\r\n    <div class=\"row\">\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Service);
            WriteLiteral("</label>\r\n            <select id=\"subSelectSvc\" class=\"form-control\"></select>\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Amount);
            // The quantity starts at 1, and min=0 lets browser validation accept 0 but flag
            // negative numbers. Both are literal markup, so they are the same for every
            // subscriber.
            WriteLiteral("</label>\r\n            <input id=\"subQuantSvc\" type=\"number\" value=\"1\" min=\"0\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 51289, "\"", 51330, 1);
#nullable restore
#line 329 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 51303, QuataRo.Tariscope.WebAdministration.Resources.Resource.AmountPlaceholder, 51303, 27, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" />\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ExtensionIP);
            // Three sections show an ExtensionIP select: dnsSource, damageDns and
            // subSelectExtension. Each has its own id, so filling one leaves the others empty.
            WriteLiteral("</label>\r\n            <select id=\"subSelectExtension\" class=\"form-control\"></select>\r\n        </div>\r\n\r\n        <div class=\"col-md-12 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Description);
            WriteLiteral("</label>\r\n            <textarea id=\"subDescriptionSvc\" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 51700, "\"", 51767, 1);
#nullable restore
#line 341 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 51714, QuataRo.Tariscope.WebAdministration.Resources.Resource.CustomerServicesTableDescriptionPlaseholder, 51714, 53, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral("></textarea>\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.From);
            WriteLiteral("</label>\r\n            <table width=\"100%\">\r\n                <tr>\r\n                    <td>\r\n                        <div class=\"form-check\">\r\n                            <input id=\"SvcFromEnabled\" type=\"checkbox\" hidden />\r\n                            <label class=\"switch\" for=\"SvcFromEnabled\" style=\"left: 50%;  top: 50%; transform: translate(-50%,10%);\"></label>\r\n                        </div>\r\n                    </td>\r\n                    <td>\r\n                        <div class=\"input-group date\" id=\"datetimepickerSvcFrom\">\r\n                            <input id=\"datetimepickerSvcFromValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 52489, "\"", 52529, 1);
#nullable restore
#line 354 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 52503, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsStartDate, 52503, 26, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control input-sm\"");
            BeginWriteAttribute("value", " value=\"", 52569, "\"", 52577, 0);
            EndWriteAttribute();
            WriteLiteral(" />\r\n                            <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n                        </div>\r\n                    </td>\r\n                </tr>\r\n            </table>\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.To);
            // Only the To date group carries disDiv in this section, so the From and To pickers
            // start with different classes.
            WriteLiteral("</label>\r\n            <table width=\"100%\">\r\n                <tr>\r\n                    <td>\r\n                        <div class=\"form-check\">\r\n                            <input id=\"SvcToEnabled\" type=\"checkbox\" hidden />\r\n                            <label class=\"switch\" for=\"SvcToEnabled\" style=\"left: 50%;  top: 50%; transform: translate(-50%,10%);\"></label>\r\n                        </div>\r\n                    </td>\r\n                    <td>\r\n                        <div class=\"input-group date disDiv\" id=\"datetimepickerSvcTo\">\r\n                            <input id=\"datetimepickerSvcToValue\" type=\"text\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 53514, "\"", 53552, 1);
#nullable restore
#line 369 "D:\Projects\TFS_Quataro\Tariscope\WebAdministration\Views\Subscribers\EditAbonent.cshtml"
WriteAttributeValue("", 53528, QuataRo.Tariscope.WebAdministration.Resources.Resource.DBCallsEndDate, 53528, 24, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" readonly class=\"form-control input-sm\"");
            BeginWriteAttribute("value", " value=\"", 53592, "\"", 53600, 0);
            EndWriteAttribute();
            // This closes both the date table and the section's row div. The caller's container
            // div is still open when the method returns.
            WriteLiteral(" />\r\n                            <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n                        </div>\r\n                    </td>\r\n                </tr>\r\n            </table>\r\n        </div>\r\n    </div>\r\n");
        }
    }
}
#pragma warning restore 1591
