/*
 * Renders a fixed Bootstrap modal, id modalCloseIssue, asking for a reason before an issue is
 * closed. It holds a switch for closing without a comment, a hidden error line, a reason input and
 * confirm and cancel buttons, all with fixed ids and localized texts from Resource, so one
 * instance per page keeps the ids distinct.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class CloseIssueDialog : TagHelper
    {
        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", "modalCloseIssue");
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml("<div class=\"modal-dialog\"><div class=\"modal-content\"><div class=\"modal-header\">");
            output.Content.AppendHtml("<button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button>");
            output.Content.AppendHtml("<h4 class=\"modal-title\">" + Resource.IssueCloseTitle + "</h4></div><div class=\"modal-body\">");

            output.Content.AppendHtml("<p>" + Resource.IssueCloseMsg + "</p>");
            output.Content.AppendHtml("<div class=\"button-group inline\" style=\"display: inline-flex; vertical-align: middle; margin-left: 5px; margin-bottom: 10px;\">");
            // The checkbox itself is hidden and starts checked; the label's for attribute lets
            // clicks on the styled switch toggle it.
            output.Content.AppendHtml("<input class=\"CB\" type=\"checkbox\" hidden=\"hidden\" id=\"CloseWithoutComment\" checked>");
            output.Content.AppendHtml("<label id=\"switchCloseWithoutComment\" class=\"switch\" for=\"CloseWithoutComment\" style=\"margin-bottom: 1px;\"></label>");       
            output.Content.AppendHtml("<span style=\"margin-left:5px;\">" + Resource.IssueCloseWithoutComment + "</span></div>");
            // Written with the hidden attribute, so it stays invisible until something removes
            // that attribute.
            output.Content.AppendHtml("<p id=\"closeError\" class=\"text-danger\" hidden><strong>" + Resource.CurrencyRateCaution + "</strong> " + Resource.IssueCloseReasonError + "</p>");
            output.Content.AppendHtml("<div class=\"form-group\">");
            output.Content.AppendHtml("<input id=\"closeReason\" placeholder=\"" + Resource.IssueReasonPlaceholder + "\" class=\"form-control\" /></div>");
            
            output.Content.AppendHtml("<div class=\"text-right\">");
            output.Content.AppendHtml("<div class=\"btn-group\">");
            // Has no data-dismiss, so clicking it leaves the dialog open; the cancel button and
            // the header × close it through Bootstrap.
            output.Content.AppendHtml("<button id=\"ConfirmCloseIssue\" type=\"button\" class=\"btn btn-danger\">" + Resource.Close + "</button>");
            output.Content.AppendHtml("<button id=\"DeleteConfirmCancel\" type=\"button\" class=\"btn btn-default\" data-dismiss=\"modal\">" + Resource.TaxDeleteBtnNo + "</button></div></div></div></div></div>");

            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
