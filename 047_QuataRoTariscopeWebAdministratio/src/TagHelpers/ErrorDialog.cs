/*
 * Renders a Bootstrap error modal with a header title, a drawn error icon, a message paragraph and
 * up to three optional footer buttons. Unlike the other dialogs here its header has no × close
 * button, so closing by button depends on a footer button whose Dismis value is modal. Title,
 * Message and all button values are concatenated into the markup as given.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class ErrorDialog : TagHelper
    {
        public string ModalID { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public string MessageID { get; set; }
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
            output.Attributes.SetAttribute("id", ModalID);
            output.Attributes.SetAttribute("role", "dialog");
            // The inline SVG draws a circle of radius 62.1 centred in a 130.2 square viewBox and
            // two lines from (34.4, 37.9) to (95.8, 92.3) and from (95.8, 38) to (34.4, 92.2),
            // crossing as an X inside it; MessageID becomes the id of the message paragraph.
            output.Content.AppendHtml("<div class=\"modal-dialog\"><div class=\"modal-content\"><div class=\"modal-header\"><h4>" + Title + "</h4></div><div class=\"modal-body\"><svg version=\"1.1\" xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 130.2 130.2\"><circle class=\"path circle\" fill=\"none\" stroke=\"#D06079\" stroke-width=\"6\" stroke-miterlimit=\"10\" cx=\"65.1\" cy=\"65.1\" r=\"62.1\" /><line class=\"path line\" fill=\"none\" stroke=\"#D06079\" stroke-width=\"6\" stroke-linecap=\"round\" stroke-miterlimit=\"10\" x1=\"34.4\" y1=\"37.9\" x2=\"95.8\" y2=\"92.3\" /><line class=\"path line\" fill=\"none\" stroke=\"#D06079\" stroke-width=\"6\" stroke-linecap=\"round\" stroke-miterlimit=\"10\" x1=\"95.8\" y1=\"38\" x2=\"34.4\" y2=\"92.2\" /></svg><p id=\"" + MessageID + "\" class=\"error\">" + Message + "</p><div class=\"text-right\"><div class=\"btn-group\">");
            // Buttons appear only when their text is non-blank, in left, center, right order; a
            // non-blank Disabled value is inserted verbatim as attribute text, e.g. "disabled".
            if (!string.IsNullOrWhiteSpace(ButtonLeftText))
                output.Content.AppendHtml("<button id=\"" + ButtonLeftId + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(ButtonLeftDisabled) ? "" : ButtonLeftDisabled) + " class=\"btn btn-" + ButtonLeftType + "\" data-dismiss=\"" + ButtonLeftDismis + "\">" + ButtonLeftText + "</button>");
            if (!string.IsNullOrWhiteSpace(ButtonCenterText))
                output.Content.AppendHtml("<button id=\"" + ButtonCenterId + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(ButtonCenterDisabled) ? "" : ButtonCenterDisabled) + " class=\"btn btn-" + ButtonCenterType + "\" data-dismiss=\"" + ButtonCenterDismis + "\">" + ButtonCenterText + "</button>");
            if (!string.IsNullOrWhiteSpace(ButtonRightText))
                output.Content.AppendHtml("<button id=\"" + ButtonRightId + "\" type =\"button\" " + (string.IsNullOrWhiteSpace(ButtonRightDisabled) ? "" : ButtonRightDisabled) + " class=\"btn btn-" + ButtonRightType + "\" data-dismiss=\"" + ButtonRightDismis + "\">" + ButtonRightText + "</button>");
            // Closes btn-group, text-right, modal-body, modal-content and modal-dialog, all opened
            // in the first fragment.
            output.Content.AppendHtml("</div></div></div></div></div>");

            // Forces an explicit end tag so the appended content renders even if the element was
            // written self-closing.
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
