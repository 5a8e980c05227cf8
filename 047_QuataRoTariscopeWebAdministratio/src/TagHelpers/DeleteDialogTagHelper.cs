/*
 * Renders a Bootstrap delete-confirmation modal with a title, an optional hidden error line, a
 * free message and confirm and cancel buttons. Every id and button text has a default, so a bare
 * element yields a dialog with id confirmDelete and localized yes and no buttons.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    /// <summary>
    /// With the default naming convention the TagHelper suffix is dropped, so this matches a
    /// &lt;delete-dialog&gt; element.
    /// </summary>
    public class DeleteDialogTagHelper : TagHelper
    {
        public string ModalId { get; set; } = "confirmDelete";
        public string Title { get; set; } = Resource.TaxDeleteTitle;
        public string DeleteConfirmId { get; set; } = "DeleteConfirm";
        public string DeleteConfirmText { get; set; } = Resource.TaxDeleteBtnYes;
        public string DeleteCancelId { get; set; } = "DeleteConfirmCancel";
        public string DeleteCancelText { get; set; } = Resource.TaxDeleteBtnNo;
        public string Message { get; set; }
        public string Error { get; set; }
        public string ErrorID { get; set; }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml("<div class=\"modal-dialog\"><div class=\"modal-content\"><div class=\"modal-header\">");
            output.Content.AppendHtml("<button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button>");
            output.Content.AppendHtml("<h4 class=\"modal-title\">" + Title + "</h4></div><div class=\"modal-body\">");
            // The error line is written only when both Error and ErrorID are non-blank, and it
            // starts hidden.
            if (!string.IsNullOrWhiteSpace(Error) && !string.IsNullOrWhiteSpace(ErrorID))
                output.Content.AppendHtml("<p id=\"" + ErrorID + "\" class=\"text-danger\" hidden><strong>" + Resource.CurrencyRateCaution + "</strong> " + Error + "</p>");

            // Message is written as raw markup just before the buttons; a null Message adds
            // nothing.
            output.Content.AppendHtml(Message + "<div class=\"text-right\"><div class=\"btn-group\" style=\"margin-top:10px;\">");
            // The confirm button has no data-dismiss, so clicking it does not close the dialog by
            // itself.
            output.Content.AppendHtml("<button id=\"" + DeleteConfirmId + "\" type=\"button\" class=\"btn btn-danger\">" + DeleteConfirmText + "</button>");
            output.Content.AppendHtml("<button id=\"" + DeleteCancelId + "\" type=\"button\" class=\"btn btn-default\" data-dismiss=\"modal\">" + DeleteCancelText + "</button></div></div></div></div></div>");

            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
