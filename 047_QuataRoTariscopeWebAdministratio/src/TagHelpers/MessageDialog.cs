/*
 * Renders a Bootstrap-style modal as the tag's own div. Process sets the outer attributes, appends
 * the dialog, header and body markup with the title and message, then calls AppendButton for the
 * left, center and right buttons before closing the nested divs. AppendButton is internal static
 * so other dialog tag helpers can write the same button markup, and it leaves out any button whose
 * text is blank.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    /// <summary>
    /// Plain message modal: header, the message paragraph and up to three optional buttons, like
    /// SuccessDialog and ErrorDialog without their icon.
    /// </summary>
    public class MessageDialog : TagHelper
    {
        public string ModalId { get; set; }
        public string Title { get; set; }
        /// <summary>
        /// These become the id attributes of the h4 and of the message paragraph, so the title and
        /// the text can be found and changed by id.
        /// </summary>
        public string TitleID { get; set; }
        public string Message { get; set; }
        public string MessageID { get; set; }
        /// <summary>
        /// For each button, Type is appended to "btn-" (for example "danger" gives class "btn
        /// btn-danger"), Dismis becomes data-dismiss, and a non-blank Disabled string is written
        /// into the tag as it is.
        /// </summary>
        public string ButtonLeftId { get; set; }
        public string ButtonLeftText { get; set; }
        public string ButtonLeftType { get; set; }
        public string ButtonLeftDismis { get; set; }
        public string ButtonLeftDisabled { get; set; }
        public string ButtonRightId { get; set; }
        public string ButtonRightText { get; set; }
        public string ButtonRightType { get; set; }
        public string ButtonRightDismis { get; set; }
        public string ButtonRightDisabled { get; set; }
        public string ButtonCenterId { get; set; }
        public string ButtonCenterText { get; set; }
        public string ButtonCenterType { get; set; }
        public string ButtonCenterDismis { get; set; }
        public string ButtonCenterDisabled { get; set; }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            // This leaves five divs open (dialog, content, body, text-right, btn-group), and the
            // string after the buttons closes exactly those five.
            output.Content.AppendHtml("<div class=\"modal-dialog\"><div class=\"modal-content\"><div class=\"modal-header\"><button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button><h4 id=\"" + TitleID + "\" class=\"modal-title\">" + Title + "</h4></div>" +
                "<div class=\"modal-body\"><p id=\"" + MessageID + "\">" + Message + "</p><div class=\"text-right\"><div class=\"btn-group\">");
            AppendButton(output, ButtonLeftId, ButtonLeftText, ButtonLeftType, ButtonLeftDismis, ButtonLeftDisabled);
            AppendButton(output, ButtonCenterId, ButtonCenterText, ButtonCenterType, ButtonCenterDismis, ButtonCenterDisabled);
            AppendButton(output, ButtonRightId, ButtonRightText, ButtonRightType, ButtonRightDismis, ButtonRightDisabled);
            output.Content.AppendHtml("</div></div></div></div></div>");
            // An explicit end tag keeps the appended content inside the div even when the page
            // wrote the tag self-closing.
            output.TagMode = TagMode.StartTagAndEndTag;
        }

        /// <summary>
        /// With text "OK", id "ok", type "primary", dismis "modal" and no disabled value, this
        /// writes a button with class "btn btn-primary" and data-dismiss="modal". A null id or
        /// dismis gives an empty attribute value.
        /// </summary>
        internal static void AppendButton(TagHelperOutput output, string id, string text, string type, string dismis, string disabled)
        {
            if (string.IsNullOrWhiteSpace(text))
                return;
            output.Content.AppendHtml("<button id=\"" + id + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(disabled) ? "" : disabled) + " class=\"btn btn-" + type + "\" data-dismiss=\"" + dismis + "\">" + text + "</button>");
        }
    }
}
