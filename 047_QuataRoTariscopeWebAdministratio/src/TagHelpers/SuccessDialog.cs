/*
 * Tag helper that turns its element into a modal success dialog. The dialog holds a header title,
 * a check-mark SVG, a message paragraph and up to three buttons, placed left, center and right.
 * Property values are inserted into the HTML exactly as given.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class SuccessDialog : TagHelper
    {
        public string ModalID { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public string MessageID { get; set; }

        public string ButtonLeftId { get; set; }
        public string ButtonLeftText { get; set; }
        public string ButtonLeftType { get; set; }
        /// <summary>
        /// Becomes the button's data-dismiss attribute value; for example, "modal" makes the button
        /// close the dialog.
        /// </summary>
        public string ButtonLeftDismis { get; set; }
        /// <summary>
        /// When not blank, written verbatim inside the button tag as an attribute, so a value such
        /// as "disabled" disables the button.
        /// </summary>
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


        /// <summary>
        /// A button is rendered only when its Text is not blank. Its Type is appended to "btn-", so
        /// "success" gives the class btn btn-success. Buttons are appended in left, center, right
        /// order.
        /// </summary>
        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", this.ModalID);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml($@"<div class=""modal-dialog""><div class=""modal-content"">" +
                $@"<div class=""modal-header""><h4>{this.Title}</h4></div>" +
                @"<div class=""modal-body"">" +
                @"<svg version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 130.2 130.2"">" +
                @"<circle class=""path circle"" fill=""none"" stroke=""#73AF55"" stroke-width=""6"" stroke-miterlimit=""10"" cx=""65.1"" cy=""65.1"" r=""62.1"" />" +
                @"<polyline class=""path check"" fill=""none"" stroke=""#73AF55"" stroke-width=""6"" stroke-linecap=""round"" stroke-miterlimit=""10"" points=""100.2,40.2 51.5,88.8 29.8,67.5 "" /></svg>" +
                $@"<p id=""{this.MessageID}"" class=""success"">{this.Message}</p><div class=""text-right""><div class=""btn-group"">");

            if (!string.IsNullOrWhiteSpace(this.ButtonLeftText))
            {
                output.Content.AppendHtml($@"<button id=""{this.ButtonLeftId}"" type=""button"" {(string.IsNullOrWhiteSpace(this.ButtonLeftDisabled) ? "" : this.ButtonLeftDisabled)} class=""btn btn-{ this.ButtonLeftType }"" data-dismiss=""{this.ButtonLeftDismis}"">{this.ButtonLeftText}</button>");
            }



            if (!string.IsNullOrWhiteSpace(this.ButtonCenterText))
            {
                output.Content.AppendHtml($@"<button id=""{this.ButtonCenterId}"" type=""button"" {(string.IsNullOrWhiteSpace(this.ButtonCenterDisabled) ? "" : this.ButtonCenterDisabled)} class=""btn btn-{this.ButtonCenterType}"" data-dismiss=""{this.ButtonCenterDismis}"">{this.ButtonCenterText}</button>");
            }

            if (!string.IsNullOrWhiteSpace(this.ButtonRightText))
            {
                output.Content.AppendHtml($@"<button id=""{this.ButtonRightId}"" type =""button"" {(string.IsNullOrWhiteSpace(this.ButtonRightDisabled) ? "" : this.ButtonRightDisabled)} class=""btn btn-{this.ButtonRightType}"" data-dismiss=""{this.ButtonRightDismis}"">{this.ButtonRightText}</button>");
            }

            // Closes the five open blocks: btn-group, text-right, modal-body, modal-content and
            // modal-dialog.
            output.Content.AppendHtml(@"</div></div></div></div></div>");
            // Forces both start and end tags to be written, even when the helper is used as a
            // self-closing element.
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
