/*
 * Renders a modal with a title, one labelled text input and two buttons, building the markup like
 * MessageDialog and calling its AppendButton for the buttons.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    /// <summary>
    /// Modal that asks for one value: header, a labelled text input, and a success and a cancel
    /// button, in the markup of the other dialogs.
    /// </summary>
    public class OneInputDialog : TagHelper
    {
        public string ModalId { get; set; }
        public string Title { get; set; }
        /// <summary>
        /// Used both as the input's id and as the label's for attribute, which ties the label to
        /// the input.
        /// </summary>
        public string InputId { get; set; }
        public string InputTitle { get; set; }
        public string InputPlaceholder { get; set; }
        public string SuccessButtonId { get; set; }
        public string SuccessButtonText { get; set; }
        public string CancelButtonText { get; set; }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            // As in MessageDialog, five divs are left open here and closed by the string after the
            // buttons.
            output.Content.AppendHtml("<div class=\"modal-dialog\"><div class=\"modal-content\"><div class=\"modal-header\"><button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button><h4 class=\"modal-title\">" + Title + "</h4></div>" +
                "<div class=\"modal-body\"><div class=\"form-group\"><label for=\"" + InputId + "\">" + InputTitle + "</label>" +
                "<input id=\"" + InputId + "\" type=\"text\" class=\"form-control\" placeholder=\"" + InputPlaceholder + "\" /></div>" +
                "<div class=\"text-right\"><div class=\"btn-group\">");
            // The success button gets class btn-success and an empty data-dismiss value, so it
            // names no dismiss target. A blank SuccessButtonText leaves it out.
            MessageDialog.AppendButton(output, SuccessButtonId, SuccessButtonText, "success", null, null);
            // The cancel button has no id and closes the modal through data-dismiss="modal".
            MessageDialog.AppendButton(output, null, CancelButtonText, "default", "modal", null);
            output.Content.AppendHtml("</div></div></div></div></div>");
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
