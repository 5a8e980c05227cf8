/*
 * Tag helper that turns its element into a modal error dialog. The dialog has a close button, a
 * title, an optional details line, a titled list and up to two buttons. The list is rendered empty
 * with the id ErrorsListId, so its items have to be added outside this helper.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class ValidationErrorDialog : TagHelper
    {
        public string ModalId { get; set; }
        public string Title { get; set; }
        public string DetailsText { get; set; }

        public string ButtonLeftId { get; set; }
        public string ButtonLeftText { get; set; }
        public string ButtonLeftType { get; set; }
        public string ButtonLeftDismis { get; set; }

        public string ButtonRightId { get; set; }
        public string ButtonRightText { get; set; }
        public string ButtonRightType { get; set; }
        public string ButtonRightDismis { get; set; }

        public string ErrorsListId { get; set; }
        public string ErrorsTitle { get; set; }
        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", this.ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml($@"<div class=""modal-dialog""><div class=""modal-content""><div class=""modal-header""><button type=""button"" class=""close"" data-dismiss=""modal"">&times;</button><h4 class=""modal-title"">{this.Title}</h4>");
            // The details line is written only when DetailsText is not blank; otherwise the header
            // holds just the close button and the title.
            if (!string.IsNullOrWhiteSpace(this.DetailsText))
            {
                output.Content.AppendHtml($@"<small class=""text-info"">{this.DetailsText}</small>");
            }

            // Closes the header, then opens the body with the empty error list.
            output.Content.AppendHtml($@"</div><div class=""modal-body""><h4>{this.ErrorsTitle}</h4><ul id=""{this.ErrorsListId}"" class=""list-counter-circle""></ul>");
            output.Content.AppendHtml("<div class=\"text-right\"><div class=\"btn-group\">");

            // Each button appears only when its Text is not blank. Its Type is appended to "btn-"
            // to form the class, and Dismis becomes the data-dismiss value.
            if (!string.IsNullOrWhiteSpace(this.ButtonLeftText))
            {
                output.Content.AppendHtml($@"<button id=""{this.ButtonLeftId}"" type=""button"" class=""btn btn-{this.ButtonLeftType}"" data-dismiss=""{this.ButtonLeftDismis}"">{this.ButtonLeftText}</button>");
            }

            if (!string.IsNullOrWhiteSpace(this.ButtonRightText))
            {
                output.Content.AppendHtml($@"<button id=""{this.ButtonRightId}"" type=""button"" class=""btn btn-{this.ButtonRightType}"" data-dismiss=""{this.ButtonRightDismis}"">{this.ButtonRightText}</button>");
            }

            // Closes the five open blocks: btn-group, text-right, modal-body, modal-content and
            // modal-dialog.
            output.Content.AppendHtml(@"</div></div></div></div></div>");
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
