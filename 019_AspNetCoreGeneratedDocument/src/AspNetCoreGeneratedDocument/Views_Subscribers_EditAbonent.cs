/*
 * Renders two HTML fragments of the subscriber edit view, typed to an Abonent model: a
 * cost-history toolbar and a cost editor form. Each method writes straight to the page output,
 * static markup through WriteLiteral and localized text from Resource through Write or attribute
 * helpers. Neither method reads the model or takes arguments, so calling one only appends markup
 * wherever it is invoked.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using Microsoft.AspNetCore.Mvc.RazorPages;
    using Microsoft.AspNetCore.Mvc.Razor;
#nullable restore
#line (1,2)-(2,43) "..\..\Views\Subscribers\EditAbonent.cshtml"
using QuataRo.Tariscope.WebAdministration.Resources;

#line default
#line hidden
#nullable disable
#nullable restore
#line (3,2)-(3,40) "..\..\Views\Subscribers\EditAbonent.cshtml"
using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line (4,2)-(4,14) "..\..\Views\Subscribers\EditAbonent.cshtml"
using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#nullable disable
#nullable restore
#line (5,2)-(5,14) "..\..\Views\Subscribers\EditAbonent.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line (6,2)-(6,24) "..\..\Views\Subscribers\EditAbonent.cshtml"
using QuataRo.Tariscope.WebAdministration.LDAP;

#line default
#line hidden
#nullable disable
#nullable restore
#line (7,2)-(7,23) "..\..\Views\Subscribers\EditAbonent.cshtml"
using QuataRo.Tariscope.Syncronization;

#line default
#line hidden
#nullable disable
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"ff33e85b8c1883f527cfa53cc7554bba0ce70aefc27030909fa540d24cb200d3", @"/Views/Subscribers/EditAbonent.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_Subscribers_EditAbonent : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.DAL.Abonent>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Writes a "costs history" label, three icon buttons (add, edit, delete) and an empty
        /// scrollable div with id personalCostTable; only the add button is emitted enabled, the
        /// edit and delete buttons carry the disabled attribute.
        /// </summary>
        async Task RenderCostsHistoryTools()
        {
            WriteLiteral("\r\n    <span class=\"inline\">\r\n        <label>");
            // Write HTML-encodes the resource string, unlike WriteLiteral, which emits its text as
            // is.
            Write(Resource.CostsHistory);
            WriteLiteral("</label>\r\n    </span>\r\n    <span id=\"btn-tools inline\">\r\n        <button id=\"btnAdd-PersSvc\" type=\"button\" class=\"btn btn-box-tool\" data-name=\"Add\" data-toggle=\"tooltip\"");
            // The arguments are the attribute name, its prefix and suffix with their positions in
            // the Razor source, and a count of one value; the positions serve source mapping and
            // do not change the output.
            BeginWriteAttribute("title", " title=\"", 55803, "\"", 55824, 1);
            // With a single value, a null resource string makes Razor drop the whole title
            // attribute instead of writing an empty one; the false flag means the value is
            // HTML-encoded.
            WriteAttributeValue("", 55811, Resource.Add, 55811, 13, false);
            EndWriteAttribute();
            // Edit starts disabled here; nothing in this method enables it.
            WriteLiteral(">\r\n            <i class=\"fa fa-plus fa-lg\"></i>\r\n        </button>\r\n\r\n        <button id=\"btnEdit-PersSvc\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Edit\" data-toggle=\"tooltip\"");
            BeginWriteAttribute("title", " title=\"", 56018, "\"", 56040, 1);
            WriteAttributeValue("", 56026, Resource.Edit, 56026, 14, false);
            EndWriteAttribute();
            WriteLiteral(">\r\n            <i class=\"fa fa-pencil-alt fa-lg\"></i>\r\n        </button>\r\n\r\n        <button id=\"btnDelete-PersSvc\" type=\"button\" class=\"btn btn-box-tool\" disabled data-name=\"Delete\" data-toggle=\"tooltip\"");
            BeginWriteAttribute("title", " title=\"", 56244, "\"", 56268, 1);
            WriteAttributeValue("", 56252, Resource.Delete, 56252, 16, false);
            EndWriteAttribute();
            // The table container is written self-closing and empty, so any rows must come from
            // elsewhere.
            WriteLiteral(">\r\n            <i class=\"fa fa-trash fa-lg\"></i>\r\n        </button>\r\n    </span>\r\n    <div id=\"personalCostTable\" style=\"overflow-y: auto; max-height: 300px; margin-left: -15px; margin-right: -14px;\" />\r\n");
        }
        #pragma warning restore 1998
        #pragma warning disable 1998
        /// <summary>
        /// Writes both the fixed-cost and factor labels side by side, a numeric amount input, a
        /// read-only start-date field with a calendar addon and a switch-styled checkbox.
        /// </summary>
        async Task RenderCostEditor()
        {
            WriteLiteral("\r\n    <div class=\"row\">\r\n        <div class=\"col-md-6 form-group\">\r\n            <label id=\"costFixed\">");
            Write(Resource.FixedCost);
            WriteLiteral("</label>\r\n            <label id=\"costFactor\">");
            Write(Resource.Factor);
            WriteLiteral("</label>\r\n            <input id=\"costAmount\" type=\"number\"");
            // A zero value count with no values still writes an empty value="" attribute.
            BeginWriteAttribute("value", " value=\"", 57451, "\"", 57459, 0);
            EndWriteAttribute();
            WriteLiteral(" class=\"form-control\"");
            BeginWriteAttribute("placeholder", " placeholder=\"", 57481, "\"", 57521, 1);
            WriteAttributeValue("", 57495, Resource.ValuePlaceholder, 57495, 26, false);
            EndWriteAttribute();
            WriteLiteral(" />\r\n        </div>\r\n        <div class=\"col-md-6 form-group\">\r\n            <label>");
            Write(Resource.From);
            WriteLiteral("</label>\r\n            <div class=\"input-group date\" id=\"datetimepickerCostFrom\">\r\n                <input id=\"datetimepickerCostFromValue\" type=\"text\"");
            // The start-date field reuses the DBCallsStartDate resource as its placeholder.
            BeginWriteAttribute("placeholder", " placeholder=\"", 57768, "\"", 57808, 1);
            WriteAttributeValue("", 57782, Resource.DBCallsStartDate, 57782, 26, false);
            EndWriteAttribute();
            // The checkbox itself is hidden; the empty label whose for targets costIsFactor is the
            // visible toggle, and clicking it flips the box.
            WriteLiteral(" readonly class=\"form-control\" />\r\n                <span class=\"input-group-addon btn\"><span class=\"glyphicon-calendar glyphicon\"></span></span>\r\n            </div>\r\n        </div>\r\n        <div class=\"col-md-12 form-group\">\r\n            <div class=\"button-group\">\r\n                <input class=\"CB\" type=\"checkbox\" hidden=\"hidden\" id=\"costIsFactor\">\r\n                <label id=\"switchcostIsFactor\" class=\"switch\" for=\"costIsFactor\" style=\"margin-bottom: 1px;\"></label>\r\n                <span style=\"margin-left:5px;\">");
            Write(Resource.isFactor);
            // Closes the row div opened at the start of this method, so both fragments leave their
            // markup balanced.
            WriteLiteral("</span>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
