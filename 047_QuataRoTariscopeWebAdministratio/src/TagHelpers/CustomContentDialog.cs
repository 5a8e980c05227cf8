/*
 * Renders a Bootstrap modal that wraps the element's own child content in a container div, with a
 * title, optional details line and up to three footer buttons. Process writes the header, then
 * renders the child content into the body, then adds the buttons, and only closes the nesting
 * after all parts are written.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class CustomContentDialog : TagHelper
    {
        public string ModalId { get; set; }
        public string Title { get; set; }
        /// <summary>
        /// Becomes the id of the h4 title, so the title can be addressed apart from the modal.
        /// </summary>
        public string TitleID { get; set; }
        public string DetailsText { get; set; }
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
        public string ContainerId { get; set; }
        public string ContainerStyle { get; set; }
        public bool IsLarge { get; set; }

        /// <summary>
        /// Child content is retrieved synchronously so that everything is appended before rendering
        /// uses the output.
        /// </summary>
        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml("<div class=\"modal-dialog " + (IsLarge ? "modal-lg" : "") + "\"><div class=\"modal-content\"><div class=\"modal-header\"><button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button><h4 id=\"" + TitleID + "\" class=\"modal-title\">" + Title + "</h4>");

            if (!string.IsNullOrWhiteSpace(DetailsText))
                output.Content.AppendHtml("<small class=\"text-info\">" + DetailsText + "</small>");

            // Blocks on the async child render; the result is the markup between this element's
            // opening and closing tags in the view.
            var content = output.GetChildContentAsync().GetAwaiter().GetResult();

            // GetContent returns the child content as an HTML string, which AppendHtml inserts
            // without further encoding inside the container.
            output.Content.AppendHtml("</div><div class=\"modal-body\"><div id=\"" + ContainerId + "\" style=\"" + ContainerStyle + "\">" + content.GetContent() + "</div>");

            // Each flag is true when that button has non-blank text; a button with blank text is
            // skipped even if its id or type is set.
            bool Left = !string.IsNullOrWhiteSpace(ButtonLeftText);
            bool Center = !string.IsNullOrWhiteSpace(ButtonCenterText);
            bool Right = !string.IsNullOrWhiteSpace(ButtonRightText);

            // Unlike ContainerDialog, the whole footer including btn-group is left out when no
            // button has text.
            if (Left || Center || Right)
            {
                output.Content.AppendHtml("<div class=\"text-right\"><div class=\"btn-group\">");
                // A non-blank Disabled value goes in verbatim as attribute text, e.g. "disabled"
                // gives type="button" disabled class=...; a blank one adds only a space.
                if (Left)
                    output.Content.AppendHtml("<button id=\"" + ButtonLeftId + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(ButtonLeftDisabled) ? "" : ButtonLeftDisabled) + " class=\"btn btn-" + ButtonLeftType + "\" data-dismiss=\"" + ButtonLeftDismis + "\">" + ButtonLeftText + "</button>");
                if (Center)
                    output.Content.AppendHtml("<button id=\"" + ButtonCenterId + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(ButtonCenterDisabled) ? "" : ButtonCenterDisabled) + " class=\"btn btn-" + ButtonCenterType + "\" data-dismiss=\"" + ButtonCenterDismis + "\">" + ButtonCenterText + "</button>");
                if (Right)
                    output.Content.AppendHtml("<button id=\"" + ButtonRightId + "\" type =\"button\" " + (string.IsNullOrWhiteSpace(ButtonRightDisabled) ? "" : ButtonRightDisabled) + " class=\"btn btn-" + ButtonRightType + "\" data-dismiss=\"" + ButtonRightDismis + "\">" + ButtonRightText + "</button>");
                // Closes the btn-group and the text-right div.
                output.Content.AppendHtml("</div></div>");
            }
            // Closes modal-body, modal-content and modal-dialog.
            output.Content.AppendHtml("</div></div></div>");


            // Ensures an explicit end tag so the modal renders as a full div even if the element
            // was written self-closing.
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
