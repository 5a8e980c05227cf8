/*
 * Renders a Bootstrap modal whose body is an empty div with the given ContainerId and
 * ContainerStyle, followed by up to two footer buttons. Title, DetailsText and button values are
 * concatenated into the markup as given, and IsLarge switches the dialog to modal-lg.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class ContainerDialog : TagHelper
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
        public string ContainerId { get; set; }
        public string ContainerStyle { get; set; }
        public bool IsLarge { get; set; }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml("<div class=\"modal-dialog " + (IsLarge ? "modal-lg" : "") + "\"><div class=\"modal-content\"><div class=\"modal-header\"><button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button><h4 class=\"modal-title\">" + Title + "</h4>");

            // Left and Right are true when the text is blank, the reverse of CustomContentDialog,
            // so buttons are written under !Left and !Right.
            bool Left = string.IsNullOrWhiteSpace(ButtonLeftText);
            bool Right = string.IsNullOrWhiteSpace(ButtonRightText);

            if (!string.IsNullOrWhiteSpace(DetailsText))
                output.Content.AppendHtml("<small class=\"text-info\">" + DetailsText + "</small>");
            // The container is emitted with no children; nothing in this class fills it.
            output.Content.AppendHtml("</div><div class=\"modal-body\"><div id=\"" + ContainerId + "\" style=\"" + ContainerStyle + "\"></div>");
            // With both texts blank the footer is still written with an empty btn-group, but gets
            // height 0 so it takes no space.
            output.Content.AppendHtml("<div class=\"text-right\" style=\"" + (Left && Right ? "height: 0 !important;" : "") + "\"><div class=\"btn-group\">");
            if (!Left)
                output.Content.AppendHtml("<button id=\"" + ButtonLeftId + "\" type=\"button\" class=\"btn btn-" + ButtonLeftType + "\" data-dismiss=\"" + ButtonLeftDismis + "\">" + ButtonLeftText + "</button>");
            if (!Right)
                output.Content.AppendHtml("<button id=\"" + ButtonRightId + "\" type=\"button\" class=\"btn btn-" + ButtonRightType + "\" data-dismiss=\"" + ButtonRightDismis + "\">" + ButtonRightText + "</button>");
            // These five closing tags match btn-group, text-right, modal-body, modal-content and
            // modal-dialog.
            output.Content.AppendHtml("</div></div></div></div></div>");


            // Forces an explicit end tag so the appended content renders even if the element was
            // written self-closing.
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
