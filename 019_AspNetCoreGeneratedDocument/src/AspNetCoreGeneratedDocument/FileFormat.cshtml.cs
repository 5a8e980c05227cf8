/*
 * Renders the edit form for a fixed-text file format model and writes the whole page in document
 * order from ExecuteAsync. The form posts to SaveConfiguration on Devices. It carries some model
 * values only as hidden inputs, lets the user edit the file extension and row delimiter, and shows
 * the skip-rows controls for one parser name alone. Each field of the model appears twice: as a
 * hidden input with data-* attributes in the model's index order, and as a visible table row
 * sorted with enabled fields first. Add-field, delete-field and sample-file panels start hidden,
 * and the page ends with a script element whose src gets a per-request query string. The only
 * state shared between steps is the tag-helper context and scope fields, which are used only
 * around that script element.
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
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.Resources;
    using QuataRo.Tariscope.Parser.Model.FixedText;
    
    /// <summary>
    /// Each attribute pairs a SHA-256 hash with a view path: this page's own view and the shared
    /// imports file. Razor hosting compares these hashes with the current file contents to decide
    /// whether this class still matches its sources, so the strings must stay exactly as they are.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"a1a0288b8c3f0b95dec9fe1711403cac967fef95a9abad92cdf67fa607f92f7b", @"/Views/Devices/Configurations/FileFormat.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Devices_Configurations_FileFormat : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.Parser.Model.FixedText.FileFormat>
    {
        /// <summary>
        /// Holds the context of the one tag-helper element on the page, the script element near the
        /// end. It is assigned by the scope manager's Begin and reset by End, so it is meaningful
        /// only between those two calls.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        private string __tagHelperStringValueBuffer;
        /// <summary>
        /// Backing store for the scope manager. It stays null until the property below is first
        /// read, so a render that never reaches a tag-helper element never creates a manager.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            // Lazily creates the manager on first read and returns the same instance afterwards,
            // so Begin and End in ExecuteAsync work on one shared stack of contexts.
            get
            {
                if (__backed__tagHelperScopeManager == null)
                {
                    // The manager receives the page's StartTagHelperWritingScope and
                    // EndTagHelperWritingScope methods. It uses them to redirect writes into a
                    // separate buffer while a tag helper's body is rendered, then restore the page
                    // writer.
                    __backed__tagHelperScopeManager = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// Holds the UrlResolutionTagHelper attached to the script element. That helper rewrites an
        /// attribute value starting with "~/" into a path relative to the application's base.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        #pragma warning disable 1998
        /// <summary>
        /// Writes the entire page into the response buffer in source order: literal HTML, encoded
        /// model and resource values, helper output and finally the script tag-helper output. Each
        /// Begin/Write/End attribute group must stay balanced and in sequence, because the
        /// attribute writer keeps state between those calls.
        /// </summary>
        public override async Task ExecuteAsync()
        {
// The requiredField class declared here is the one applied to table rows whose field is not
// optional, further down. Those rows are rendered bold.
WriteLiteral("\r\n<style>\r\n    .requiredField {\r\n        font-weight: bold;\r\n    }\r\n</style>\r\n\r\n<input id=\"lblYes\" type=\"text\" name=\"name\"");
// BeginWriteAttribute takes the attribute name, its prefix text and offset, the closing suffix and
// offset, and how many value parts follow. Here that count is 1, and the numbers are source
// positions used only for mapping.
BeginWriteAttribute("value", " value=\"", 229, "\"", 250, 1);
#nullable restore
#line 12 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
// The false flag marks the value as non-literal, so the resource string is HTML-encoded before it
// goes inside the quotes. A quote character in the text therefore cannot end the attribute early.
WriteAttributeValue("", 237, QuataRo.Tariscope.WebAdministration.Resources.Resource.Yes, 237, 13, false);

#line default
#line hidden
#nullable disable
// Closes the attribute. With a single value part, Razor leaves out the whole value attribute when
// that part is null, rather than writing value="".
EndWriteAttribute();
// Like lblYes, this hidden input exists only to place a resource string in the page under a fixed
// id. Here the string is the "No" text, under the id lblNo.
WriteLiteral(" hidden />\r\n<input id=\"lblNo\" type=\"text\" name=\"name\"");
BeginWriteAttribute("value", " value=\"", 304, "\"", 324, 1);
#nullable restore
#line 13 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 312, QuataRo.Tariscope.WebAdministration.Resources.Resource.No, 312, 12, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(" hidden />\r\n\r\n");
#nullable restore
#line 16 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
// The using block makes the form's closing tag appear when the block ends, after the Save and
// Cancel buttons. Everything rendered inside therefore belongs to the form, which has the id
// PBXEditConfigurationFrom and posts to SaveConfiguration on Devices.
using (Html.BeginForm("SaveConfiguration", "Devices", FormMethod.Post, new { @id = "PBXEditConfigurationFrom" }))
{    
    

#line default
#line hidden
#nullable disable
#nullable restore
#line 18 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
   // The model values written as hidden inputs here have no visible editor on this page. Each
   // hidden input keeps its value in the form under the property's own name, so the value travels
   // alongside the edited ones.
   Write(Html.HiddenFor(model => model.Name));

#line default
#line hidden
#nullable disable
#nullable restore
#line 19 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
   Write(Html.HiddenFor(model => model.Encoding));

#line default
#line hidden
#nullable disable
#nullable restore
#line 20 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
   Write(Html.HiddenFor(model => model.ColumnDelimiter));

#line default
#line hidden
#nullable disable
#nullable restore
#line 21 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
   // FirstRowContent is carried the same way: rendered only as a hidden value, with no control on
   // this page to change it.
   Write(Html.HiddenFor(model => model.FirstRowContent));

#line default
#line hidden
#nullable disable
#nullable restore
#line 22 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
   Write(Html.HiddenFor(model => model.FileType));

#line default
#line hidden
#nullable disable
// The label's for value matches the id that TextBoxFor produces from the property name
// FileExtensions. Clicking the label therefore focuses the box.
WriteLiteral("    <div class=\"row\">\r\n        <div class=\"col-md-6 form-group\">\r\n            <label for=\"FileExtensions\" class=\"control-label\">");
#nullable restore
#line 25 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.FileExtension);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n            ");
#nullable restore
#line 26 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
       // TextBoxFor takes its id, name and current value from the FileExtensions property. The
       // anonymous object adds the CSS classes and a placeholder taken from the resources.
       Write(Html.TextBoxFor(model => model.FileExtensions, new { @class = "form-control input-sm", @placeholder = Resource.FileExtensionPlaceholder }));

#line default
#line hidden
#nullable disable
WriteLiteral("\r\n        </div>\r\n\r\n        <div class=\"col-md-6 form-group\">\r\n            <label for=\"ColumnDelimiter\" class=\"control-label\">");
#nullable restore
#line 30 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                          Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.RowDelimiter);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n");
#nullable restore
#line 31 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
             // Builds the four row-delimiter options by hand. Each option's text is the enum
             // member's name and its value is a fixed digit, so the CRLF option shows "CRLF" and
             // submits "2". Reordering or renumbering these entries changes what the form posts
             // for each choice.
             var resultBool1 = new List<SelectListItem>
            {
                new SelectListItem() { Text = EnumRowDelimiter.CR.ToString(), Value = "0" },
                new SelectListItem() { Text = EnumRowDelimiter.LF.ToString(), Value = "1" },
                new SelectListItem() { Text = EnumRowDelimiter.CRLF.ToString(), Value = "2" },
                new SelectListItem() { Text = EnumRowDelimiter.LFCR.ToString(), Value = "3" },
            };

#line default
#line hidden
#nullable disable
WriteLiteral("            ");
#nullable restore
#line 37 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
       // The select gets the name and id RowDelimiter. The "Value" and "Text" arguments tell
       // SelectList which properties of each item to use, and the helper marks as selected the
       // option that matches the model's current RowDelimiter.
       Write(Html.DropDownListFor(model => model.RowDelimiter, new SelectList(resultBool1, "Value", "Text"), htmlAttributes: new { @class = "form-control input-sm" }));

#line default
#line hidden
#nullable disable
WriteLiteral("\r\n        </div>\r\n\r\n");
#nullable restore
#line 40 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
         // ViewBag is dynamic, so this is a runtime string comparison against one exact parser
         // name. For any other name, or if ParserName was never set, the else branch runs and the
         // two skip-rows values are carried as hidden inputs. Either way they stay in the form.
         if (ViewBag.ParserName == "Siemens Hipath 4000")
        {

#line default
#line hidden
#nullable disable
// The label's for value points at the DontProcExtension text box rendered below the checkbox in
// this group.
WriteLiteral("            <div class=\"col-md-12 form-group\">\r\n                <label for=\"DontProcExtension\" class=\"control-label\">");
#nullable restore
#line 43 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SkipRowsVCE);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n                <div class=\"form-check\" style=\"margin-bottom: 10px; display: inline-block;\">\r\n                    ");
#nullable restore
#line 45 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
               // CheckBoxFor writes the checkbox plus a hidden companion input holding false. An
               // unchecked box therefore still posts a value for DontProc. The box itself gets the
               // hidden class so only the switch label below is seen.
               Write(Html.CheckBoxFor(model => model.DontProc, new { @class = "hidden" }));

#line default
#line hidden
#nullable disable
// A label tied to the DontProc checkbox through its for value toggles that checkbox when clicked.
// This switch label stands in for the hidden box.
WriteLiteral("\r\n                    <label class=\"switch\" for=\"DontProc\" style=\"margin-left: 10px; margin-bottom: 0; margin-top: 1px;\"></label>\r\n                </div>\r\n                ");
#nullable restore
#line 48 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
           // Editable text box for DontProcExtension, shown only in this branch, with a numeric
           // placeholder from the resources.
           Write(Html.TextBoxFor(model => model.DontProcExtension, new { @class = "form-control input-sm", @placeholder = Resource.NumberPlaceholder }));

#line default
#line hidden
#nullable disable
WriteLiteral("\r\n            </div>\r\n");
#nullable restore
#line 50 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
        }
        else
        {

#line default
#line hidden
#nullable disable
#nullable restore
#line 53 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
       // A bool written by HiddenFor appears as "True" or "False". This is the same value the
       // checkbox branch would submit, just not editable here.
       Write(Html.HiddenFor(model => model.DontProc));

#line default
#line hidden
#nullable disable
#nullable restore
#line 54 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
       // Keeps DontProcExtension in the form unchanged for parsers that get no editor for it.
       Write(Html.HiddenFor(model => model.DontProcExtension));

#line default
#line hidden
#nullable disable
#nullable restore
#line 55 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
        }

#line default
#line hidden
#nullable disable
// Heading for the fields area, with two links beside it. The hide link is visible at first and the
// show link starts with display:none.
WriteLiteral("\r\n        <div class=\"form-group col-md-12\">\r\n            <label for=\"History\">");
#nullable restore
#line 57 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                           Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ImportWizardTitleTab4);

#line default
#line hidden
#nullable disable
WriteLiteral(" (<a id=\"fsHideFields\" style=\"cursor: pointer;\">");
#nullable restore
#line 57 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                         Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.hide);

#line default
#line hidden
#nullable disable
WriteLiteral("</a><a id=\"fsShowFields\" style=\"cursor: pointer; display: none; \">");
#nullable restore
#line 57 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                                                                                                           Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.show);

#line default
#line hidden
#nullable disable
// The realFFFields container is never shown. It holds one hidden input per field, and all field
// settings are carried as data-* attributes on those inputs.
WriteLiteral("</a>)</label>\r\n            <div id=\"realFFFields\" style=\"display: none;\">\r\n");
#nullable restore
#line 59 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                        // Iterates by index from 0 to FieldsCount - 1 and reads Model.Fields[i].
                        // This relies on FieldsCount not exceeding the number of entries in
                        // Fields, or the indexer throws. A count of zero renders no inputs.
                        for (int i = 0; i < Model.FieldsCount; i++)
                        {

#line default
#line hidden
#nullable disable
// Each field becomes one input whose id and name are "fff_" followed by the field name. A field
// named CallDate, for example, yields id="fff_CallDate" and name="fff_CallDate". Two fields with
// the same name would therefore produce duplicate ids.
WriteLiteral("                    <input");
// The value count is 2 because the id is made of two parts written back to back: the literal
// prefix and the field name.
BeginWriteAttribute("id", " id=\"", 3224, "\"", 3254, 2);
// The true flag marks "fff_" as literal text, so it is written without encoding, unlike the field
// name that follows.
WriteAttributeValue("", 3229, "fff_", 3229, 4, true);
#nullable restore
#line 60 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 3233, Model.Fields[i].Name, 3233, 21, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
// Every per-field input carries the same data-label value, FFFields, which lets all of them be
// selected as a group.
WriteLiteral(" data-label=\"FFFields\"\r\n                           data-fieldname=\"");
#nullable restore
#line 61 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                      // Write HTML-encodes the value, so quotes or angle brackets
                                      // in a field name cannot break out of the surrounding
                                      // attribute.
                                      Write(Model.Fields[i].Name);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-start=\"");
#nullable restore
#line 62 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(Model.Fields[i].StartPos);

#line default
#line hidden
#nullable disable
// The attribute is named data-lenght exactly as written, so anything that reads the length back
// must use that spelling.
WriteLiteral("\"\r\n                           data-lenght=\"");
#nullable restore
#line 63 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(Model.Fields[i].Length);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-format=\"");
#nullable restore
#line 64 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                   Write(Model.Fields[i].ParseFormat);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-type=\"");
#nullable restore
#line 65 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                 // Casting to int writes the numeric code instead of the member
                                 // name. This matches the numeric Value strings used by the
                                 // fffTypes select further down.
                                 Write((int)Model.Fields[i].DataType);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-validation=\"");
#nullable restore
#line 66 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                       Write(Model.Fields[i].FieldMask);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-description=\"");
#nullable restore
#line 67 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                        Write(Model.Fields[i].Description);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-enabled=\"");
#nullable restore
#line 68 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                    // A bool written this way appears as "True" or "False". The
                                    // same holds for data-optional and data-trim below.
                                    Write(Model.Fields[i].IsEnabled);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-optional=\"");
#nullable restore
#line 69 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                     Write(Model.Fields[i].IsOptional);

#line default
#line hidden
#nullable disable
WriteLiteral("\"\r\n                           data-trim=\"");
#nullable restore
#line 70 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                 Write(Model.Fields[i].IsTrimSpaces);

#line default
#line hidden
#nullable disable
WriteLiteral("\"");
// The name attribute's prefix includes a line break and indentation, so the attribute starts on
// its own line in the output. It is built from the same two parts as the id.
BeginWriteAttribute("name", "\r\n                           name=\"", 3982, "\"", 4042, 2);
WriteAttributeValue("", 4017, "fff_", 4017, 4, true);
#nullable restore
#line 71 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 4021, Model.Fields[i].Name, 4021, 21, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
// Every per-field input has the constant value 1; the field's actual settings are in the data-*
// attributes.
WriteLiteral("\r\n                           value=\"1\" />\r\n");
#nullable restore
#line 73 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                        }

#line default
#line hidden
#nullable disable
// The panel heading holds the toolbar buttons for the fields table. Which buttons appear depends
// on the parser name below.
WriteLiteral("            </div>\r\n            <div id=\"fieldsTableSection\" class=\"panel panel-default\">\r\n                <div class=\"panel-heading\">\r\n                    <div class=\"row\" style=\"padding-left: 5px;\">\r\n");
#nullable restore
#line 77 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                         // For this one parser name, only an Edit button is rendered, with no Add
                         // or Delete. Any other parser name gets all three buttons.
                         if (ViewBag.ParserName == "Avaya Definity")
                        {

#line default
#line hidden
#nullable disable
// Edit starts disabled in both branches.
WriteLiteral("                            <button id=\"btnEdit-History\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Edit\" data-toggle=\"tooltip\"");
BeginWriteAttribute("title", " title=\"", 4547, "\"", 4569, 1);
#nullable restore
#line 79 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 4555, QuataRo.Tariscope.WebAdministration.Resources.Resource.Edit, 4555, 14, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(">\r\n                                <i class=\"fa fa-pencil-alt fa-lg\"></i>\r\n                            </button>\r\n");
#nullable restore
#line 81 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                        }
                        else
                        {

#line default
#line hidden
#nullable disable
// Add is the only toolbar button that is enabled when the page loads.
WriteLiteral("                            <button id=\"btnAdd-History\" type=\"button\" class=\"btn btn-box-tool\" data-name=\"Add\" data-toggle=\"tooltip\"");
BeginWriteAttribute("title", " title=\"", 4900, "\"", 4921, 1);
#nullable restore
#line 83 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 4908, QuataRo.Tariscope.WebAdministration.Resources.Resource.Add, 4908, 13, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(">\r\n                                <i class=\"fa fa-plus fa-lg\"></i>\r\n                            </button>\r\n");
WriteLiteral("                            <button id=\"btnEdit-History\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Edit\" data-toggle=\"tooltip\"");
BeginWriteAttribute("title", " title=\"", 5175, "\"", 5197, 1);
#nullable restore
#line 87 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 5183, QuataRo.Tariscope.WebAdministration.Resources.Resource.Edit, 5183, 14, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(">\r\n                                <i class=\"fa fa-pencil-alt fa-lg\"></i>\r\n                            </button>\r\n");
// Delete starts disabled, like Edit.
WriteLiteral("                            <button id=\"btnDelete-History\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Delete\" data-toggle=\"tooltip\"");
BeginWriteAttribute("title", " title=\"", 5461, "\"", 5485, 1);
#nullable restore
#line 91 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 5469, QuataRo.Tariscope.WebAdministration.Resources.Resource.Delete, 5469, 16, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(">\r\n                                <i class=\"fa fa-trash fa-lg\"></i>\r\n                            </button>\r\n");
#nullable restore
#line 93 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                        }

#line default
#line hidden
#nullable disable
// The table body sits in a container with a fixed height of 300px and vertical scrolling, so long
// field lists scroll inside the panel instead of stretching the page.
WriteLiteral("                    </div>\r\n                </div>\r\n                <div id=\"fieldsTable\" class=\"panel-body\" style=\"padding: 0; height: 300px; overflow-y: auto;\">\r\n                    <div class=\"table-responsive\">\r\n                        <table id=\"tariscope-fileformatfields\" class=\"table tableSM table-bordered table-tariscope\">\r\n                            <thead>\r\n                                <tr>\r\n                                    <th style=\"padding-left: 8px !important;\">");
#nullable restore
#line 100 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Name);

#line default
#line hidden
#nullable disable
WriteLiteral("</th>\r\n                                    <th>");
#nullable restore
#line 101 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                   Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Begin);

#line default
#line hidden
#nullable disable
WriteLiteral("</th>\r\n                                    <th>");
#nullable restore
#line 102 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                   Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Lenght);

#line default
#line hidden
#nullable disable
WriteLiteral("</th>\r\n                                    <th>");
#nullable restore
#line 103 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                   Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.End);

#line default
#line hidden
#nullable disable
WriteLiteral("</th>\r\n                                    <th style=\"padding-right: 10px !important;\">");
#nullable restore
#line 104 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                           Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EnabledField);

#line default
#line hidden
#nullable disable
WriteLiteral(@"</th>
                                </tr>
                            </thead>
                            <tbody id=""bodyFFfieldsSection"">
");
#nullable restore
#line 107 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                 // Sorting by !IsEnabled puts enabled fields first, because false
                                 // orders before true, and then sorts by StartPos ascending. For A
                                 // (enabled, 10), B (disabled, 0) and C (enabled, 0), the rows
                                 // come out as C, A, B. This order can differ from the index order
                                 // of the hidden inputs above.
                                 foreach (var item in Model.Fields.OrderBy(x => !x.IsEnabled).ThenBy(x => x.StartPos))
                                {

#line default
#line hidden
#nullable disable
WriteLiteral("                                    <tr");
BeginWriteAttribute("class", " class=\"", 6759, "\"", 6810, 1);
#nullable restore
#line 108 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
// Optional fields get a single-space class, and required ones get requiredField, which the style
// block at the top renders bold.
WriteAttributeValue("", 6767, item.IsOptional ? " " : " requiredField", 6767, 43, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
WriteLiteral(@">
                                        <td data-name=""Name"" style=""padding-left: 10px !important;"">");
#nullable restore
#line 109 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                     Write(item.Name);

#line default
#line hidden
#nullable disable
WriteLiteral("</td>\r\n                                        <td data-name=\"StartPos\">");
#nullable restore
#line 110 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                           Write(item.StartPos);

#line default
#line hidden
#nullable disable
WriteLiteral("</td>\r\n                                        <td data-name=\"Length\">");
#nullable restore
#line 111 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                         Write(item.Length);

#line default
#line hidden
#nullable disable
WriteLiteral("</td>\r\n                                        <td data-name=\"EndPos\">");
#nullable restore
#line 112 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                         // The end column is computed by the field's own
                                                         // EndPos method, not read from a stored value.
                                                         Write(item.EndPos());

#line default
#line hidden
#nullable disable
WriteLiteral("</td>\r\n                                        <td data-name=\"IsEnabled\" style=\"padding-right: 10px !important;\">");
#nullable restore
#line 113 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                    // Enabled state is shown with the same Yes and No
                                                                                    // resource strings that were placed in lblYes and
                                                                                    // lblNo.
                                                                                    Write(item.IsEnabled ? QuataRo.Tariscope.WebAdministration.Resources.Resource.Yes : QuataRo.Tariscope.WebAdministration.Resources.Resource.No);

#line default
#line hidden
#nullable disable
WriteLiteral("</td>\r\n                                    </tr>\r\n");
#nullable restore
#line 115 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                }

#line default
#line hidden
#nullable disable
// The add/edit field panel starts hidden. Its inputs have fff-prefixed ids and no name attributes,
// so they are not part of the form submission.
WriteLiteral(@"                            </tbody>
                        </table>
                    </div>
                </div>
            </div>
            <div id=""addFieldSection"" class=""panel panel-default"" style=""display: none;"">
                <div class=""panel-body"" style=""padding: 20px;"">
                    <div class=""row"">
                        <div class=""col-md-12 form-group"">
                            <label>");
#nullable restore
#line 124 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                              Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Name);

#line default
#line hidden
#nullable disable
// Both the empty-name and name-exists messages start hidden.
WriteLiteral("</label>\r\n                            <p id=\"emptyfffName\" class=\"text-danger\" style=\"display: none;\"><strong>");
#nullable restore
#line 125 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                              Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);

#line default
#line hidden
#nullable disable
WriteLiteral("</strong> ");
#nullable restore
#line 125 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EmptyName);

#line default
#line hidden
#nullable disable
WriteLiteral("</p>\r\n                            <p id=\"existfffName\" class=\"text-info\" style=\"display: none;\"><strong>");
#nullable restore
#line 126 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateCaution);

#line default
#line hidden
#nullable disable
WriteLiteral("</strong> ");
#nullable restore
#line 126 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NameExists);

#line default
#line hidden
#nullable disable
WriteLiteral("</p>\r\n                            <input id=\"fffName\" type=\"text\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 8264, "\"", 8316, 1);
#nullable restore
#line 127 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 8278, QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesNamePlaceholder, 8278, 38, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
// A value count of 0 makes the begin/end pair write value="" with nothing inside the quotes. The
// same pattern repeats for the start, length, format and mask inputs.
BeginWriteAttribute("value", " value=\"", 8317, "\"", 8325, 0);
EndWriteAttribute();
// The enabled, optional and trim checkboxes are hidden. Each is toggled through the switch label
// tied to it by its for value.
WriteLiteral(" class=\"form-control input-sm\" />\r\n                        </div>\r\n\r\n                        <div class=\"col-md-4 form-group\">\r\n                            <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                                <input id=\"fffEnabled\" type=\"checkbox\" hidden />\r\n                                <label class=\"switch\" for=\"fffEnabled\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                                <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 134 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EnabledField);

#line default
#line hidden
#nullable disable
WriteLiteral("</span>\r\n                            </div>\r\n                        </div>\r\n                        <div class=\"col-md-4 form-group\">\r\n                            <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                                <input id=\"fffOptional\" type=\"checkbox\" hidden />\r\n                                <label class=\"switch\" for=\"fffOptional\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                                <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 141 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.OptionalField);

#line default
#line hidden
#nullable disable
WriteLiteral("</span>\r\n                            </div>\r\n                        </div>\r\n                        <div class=\"col-md-4 form-group\">\r\n                            <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                                <input id=\"fffTrim\" type=\"checkbox\" hidden />\r\n                                <label class=\"switch\" for=\"fffTrim\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                                <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 148 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DeleteSpaces);

#line default
#line hidden
#nullable disable
// enabledFFfieldsSection groups the start, length, format, type and mask inputs.
WriteLiteral("</span>\r\n                            </div>\r\n                        </div>\r\n\r\n                        <div id=\"enabledFFfieldsSection\">\r\n                            <div class=\"col-md-6 form-group\">\r\n                                <label>");
#nullable restore
#line 154 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Begin);

#line default
#line hidden
#nullable disable
// The browser limits the number input to whole numbers from 0 upward.
WriteLiteral("</label>\r\n                                <input id=\"fffStart\" type=\"number\" min=\"0\" step=\"1\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 10250, "\"", 10290, 1);
#nullable restore
#line 155 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 10264, QuataRo.Tariscope.WebAdministration.Resources.Resource.BeginPlaceholder, 10264, 26, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
BeginWriteAttribute("value", " value=\"", 10291, "\"", 10299, 0);
EndWriteAttribute();
WriteLiteral(" class=\"form-control input-sm\" />\r\n                            </div>\r\n                            <div class=\"col-md-6 form-group\">\r\n                                <label>");
#nullable restore
#line 158 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Lenght);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n                                <input id=\"fffLenght\" type=\"number\" min=\"0\" step=\"1\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 10583, "\"", 10624, 1);
#nullable restore
#line 159 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 10597, QuataRo.Tariscope.WebAdministration.Resources.Resource.LenghtPlaceholder, 10597, 27, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
BeginWriteAttribute("value", " value=\"", 10625, "\"", 10633, 0);
EndWriteAttribute();
WriteLiteral(" class=\"form-control input-sm\" />\r\n                            </div>\r\n\r\n                            <div class=\"col-md-6 form-group\">\r\n                                <label>");
#nullable restore
#line 163 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.FieldsFormat);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n                                <input id=\"fffFormat\" type=\"text\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 10906, "\"", 10951, 1);
#nullable restore
#line 164 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 10920, QuataRo.Tariscope.WebAdministration.Resources.Resource.DateformatPlaceholder, 10920, 31, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
BeginWriteAttribute("value", " value=\"", 10952, "\"", 10960, 0);
EndWriteAttribute();
WriteLiteral(" class=\"form-control input-sm\" />\r\n                            </div>\r\n                            <div class=\"col-md-6 form-group\">\r\n                                <label>");
#nullable restore
#line 167 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Type);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n");
#nullable restore
#line 168 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                   // Builds one option per TypeCode member, in ascending numeric
                                   // order, which gives 18 options from Empty (0) to String (18).
                                   // The value 17 is absent because TypeCode defines no member for
                                   // it. Each option shows the member name and submits its number,
                                   // so Int32 submits "9".
                                   List<SelectListItem> items1 = new List<SelectListItem>();
                                    foreach (TypeCode value in (TypeCode[])Enum.GetValues(typeof(TypeCode)))
                                    {
                                        items1.Add(new SelectListItem { Text = value.ToString(), Value = ((int)value).ToString() });
                                    }

#line default
#line hidden
#nullable disable
WriteLiteral("                                ");
#nullable restore
#line 172 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                           // This select is named fffTypes and is not bound to a model property.
                           // Unless view data or model state holds an fffTypes value, no option is
                           // marked selected, and the browser shows the first one, Empty.
                           Write(Html.DropDownList("fffTypes", new SelectList(items1, "Value", "Text"), htmlAttributes: new { @class = "form-control input-sm" }));

#line default
#line hidden
#nullable disable
WriteLiteral(@"
                            </div>

                            <div class=""col-md-12 form-group"">
                                <label>");
#nullable restore
#line 176 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.FieldMask);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n                                <input id=\"fffValid\" type=\"text\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 12054, "\"", 12098, 1);
#nullable restore
#line 177 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 12068, QuataRo.Tariscope.WebAdministration.Resources.Resource.FieldMaskPlaceholder, 12068, 30, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
BeginWriteAttribute("value", " value=\"", 12099, "\"", 12107, 0);
EndWriteAttribute();
WriteLiteral(" class=\"form-control input-sm\" />\r\n                            </div>\r\n                        </div>\r\n\r\n                        <div class=\"col-md-12 form-group\">\r\n                            <label>");
#nullable restore
#line 181 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                              Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Description);

#line default
#line hidden
#nullable disable
WriteLiteral("</label>\r\n                            <textarea id=\"fffDescription\" type=\"text\"");
BeginWriteAttribute("placeholder", " placeholder=\"", 12408, "\"", 12475, 1);
#nullable restore
#line 182 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
WriteAttributeValue("", 12422, QuataRo.Tariscope.WebAdministration.Resources.Resource.CustomerServicesTableDescriptionPlaseholder, 12422, 53, false);

#line default
#line hidden
#nullable disable
EndWriteAttribute();
// The Save and Cancel buttons of the add panel are plain type=button buttons, so they never submit
// the form.
WriteLiteral(" class=\"form-control input-sm\"></textarea>\r\n                        </div>\r\n                    </div>\r\n                    <div class=\"text-right\">\r\n                        <div class=\"btn-group\">\r\n                            <button id=\"btnConfirmAddField\" type=\"button\" class=\"btn btn-info btn-xs\">");
#nullable restore
#line 186 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);

#line default
#line hidden
#nullable disable
WriteLiteral("</button>\r\n                            <button id=\"btnCloseAddField\" type=\"button\" class=\"btn btn-default btn-xs\">");
#nullable restore
#line 187 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
WriteLiteral(@"</button>
                        </div>
                    </div>
                </div>
            </div>
            <div id=""deleteFieldSection"" class=""panel panel-default"" style=""display: none;"">
                <div class=""panel-body"" style=""padding: 20px;"">
                    <div class=""text-center"" style=""margin-bottom: 25px;"">
                        <H4>");
#nullable restore
#line 192 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                       Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DeleteFieldMsg);

#line default
#line hidden
#nullable disable
// Confirm and Cancel buttons for the delete panel, again plain buttons that do not submit the
// form.
WriteLiteral("</H4>\r\n                    </div>\r\n                    <div class=\"text-right\">\r\n                        <div class=\"btn-group\">\r\n                            <button id=\"btnConfirmDeleteField\" type=\"button\" class=\"btn btn-danger btn-xs\">");
#nullable restore
#line 195 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                     Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Delete);

#line default
#line hidden
#nullable disable
WriteLiteral("</button>\r\n                            <button id=\"btnCloseDeleteField\" type=\"button\" class=\"btn btn-default btn-xs\">");
#nullable restore
#line 196 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
// The file input accepts several files and is hidden. The sample-file area below starts collapsed,
// showing only its show link.
WriteLiteral(@"</button>
                        </div>
                    </div>
                </div>
            </div>
        </div>

        <div class=""form-group col-md-12"">
            <input id=""FileInput"" type='file' multiple style=""display: none;"">
            <label for=""History"">");
#nullable restore
#line 206 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                           Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SampleFile);

#line default
#line hidden
#nullable disable
WriteLiteral(" (<a id=\"fsUploadTestFile\" style=\"cursor: pointer;\">");
#nullable restore
#line 206 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.UploadTestFile);

#line default
#line hidden
#nullable disable
WriteLiteral("</a>, <a id=\"fsRefreshSample\" class=\"disDiv\" style=\"cursor: pointer;\">");
#nullable restore
#line 206 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.RefreshSM);

#line default
#line hidden
#nullable disable
WriteLiteral("</a>, <a id=\"fsHideFile\" style=\"display: none; cursor: pointer;\">");
#nullable restore
#line 206 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                                                                                           Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.hide);

#line default
#line hidden
#nullable disable
WriteLiteral("</a><a id=\"fsHShowFile\" style=\"cursor: pointer;\">");
#nullable restore
#line 206 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                                                                                                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.show);

#line default
#line hidden
#nullable disable
// Until a test file is loaded, the example panel holds only the NeedTestFile message. The panel
// itself starts with display:none.
WriteLiteral(@"</a>)</label>
            <div id=""examleTablesection"" class=""panel panel-default"" style=""height: 300px; overflow-y: auto; display: none;"">
                <div id=""exmapleTable"" class=""panel-body"" style=""padding: 0;"">
                    <br />
                    <br />
                    <br />
                    <div class=""well well-sm""><div class=""text-center"">");
#nullable restore
#line 212 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NeedTestFile);

#line default
#line hidden
#nullable disable
// The main Save button is type=button, so it does not submit the form directly. Its onclick calls
// FileFormatCustomJson first, because it is an argument, and passes the result with the button to
// SendConfiguration.
WriteLiteral("</div></div>\r\n                </div>\r\n            </div>\r\n        </div>\r\n\r\n        <div class=\"col-md-12 text-right\" style=\"margin-top: 15px;\">\r\n            <div class=\"btn-group\">\r\n                <button type=\"button\" class=\"btn btn-success\" onclick=\"SendConfiguration(this, FileFormatCustomJson())\" data-dismiss=\"modal\">");
#nullable restore
#line 218 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                                                                                                                               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);

#line default
#line hidden
#nullable disable
WriteLiteral("</button>\r\n                <button type=\"button\" data-dismiss=\"modal\" class=\"btn btn-default\">");
#nullable restore
#line 219 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
                                                                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
// Closes the layout row. The closing brace that follows ends the BeginForm block, which writes the
// form's closing tag.
WriteLiteral("</button>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
#nullable restore
#line 222 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
}

#line default
#line hidden
#nullable disable
WriteLiteral("\r\n");
// Opens the script element as a tag-helper scope. The identifier string marks this element
// uniquely, and the body delegate is empty because the element has no content of its own.
__tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "a1a0288b8c3f0b95dec9fe1711403cac967fef95a9abad92cdf67fa607f92f7b54480", async() => {
                }
                );
                // The instance comes from the page's tag-helper factory and is registered with the
                // context, so the runner processes it for this element.
                __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
                __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
                // The src value is assembled from two parts, the literal path and the tick count,
                // in double quotes.
                BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
                // The leading "~/" is resolved by UrlResolutionTagHelper against the application
                // base. An app hosted under /admin would get
                // /admin/js/Devices/Configurations/FileFormat.js? followed by the ticks.
                AddHtmlAttributeValue("", 15250, "~/js/Devices/Configurations/FileFormat.js?", 15250, 42, true);
#nullable restore
#line 225 "C:\Users\devuser\Desktop\Tariscope\WebAdministration\Views\Devices\Configurations\FileFormat.cshtml"
// DateTime.Now.Ticks differs on every render, so each response points at a new URL. The browser
// then fetches the script again instead of reusing a cached copy.
AddHtmlAttributeValue("", 15292, DateTime.Now.Ticks, 15292, 19, false);

#line default
#line hidden
#nullable disable
EndAddHtmlAttributeValues(__tagHelperExecutionContext);
// Runs every tag helper registered on the element before anything for it is written.
await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
// Renders the empty body only when no tag helper has already replaced the content.
if (!__tagHelperExecutionContext.Output.IsContentModified)
{
await __tagHelperExecutionContext.SetOutputContentAsync();
}
// Writes the finished script element, with its resolved src, into the page.
Write(__tagHelperExecutionContext.Output);
// End pops this element's context off the scope manager, returning to the state before Begin.
__tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
        #pragma warning restore 1998
        /// <summary>
        /// The properties marked RazorInjectAttribute are filled in by the view engine before
        /// ExecuteAsync runs. Their private setters keep page code from reassigning them.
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
        /// Html is typed to the page's model, which is what lets the HiddenFor, TextBoxFor,
        /// CheckBoxFor and DropDownListFor lambdas compile against FileFormat.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<QuataRo.Tariscope.Parser.Model.FixedText.FileFormat> Html { get; private set; }
        /// <summary>
        /// A single runner instance, created with the page, executes the tag helpers attached to
        /// the script element.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
    }
}
#pragma warning restore 1591
