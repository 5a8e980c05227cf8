/*
 * Renders a hidden navbar list item with a bell icon, a hidden task counter starting at 0 and an
 * empty dropdown list, then loads /js/background.js. The markup only supplies fixed ids
 * (BackgroundNotificatorTasks, its Counter and Content) for that script to use, so one instance
 * per page matches them.
 */
using Microsoft.AspNetCore.Razor.TagHelpers;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class BackgroundNotificator : TagHelper
    {
        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "li";
            output.Attributes.SetAttribute("class", "dropdown messages-menu");
            output.Attributes.SetAttribute("id", "BackgroundNotificatorTasks");
            output.Attributes.SetAttribute("style", "display: none;");
            output.Content.AppendHtml("<div class=\"rightBtn btn\" style=\"position: relative; \">");
            output.Content.AppendHtml("<div style=\"margin-top: 5px;\" data-toggle=\"dropdown\" aria-haspopup=\"true\" aria-expanded=\"false\">");
            output.Content.AppendHtml("<i class=\"fas fa-bell fa-2x\" style=\"color: whitesmoke;\"></i>");
            output.Content.AppendHtml("<span id=\"BackgroundNotificatorTasksCounter\" class=\"layers-counter\" style=\"display: none;\">0</span>");
            output.Content.AppendHtml("</div>");
            output.Content.AppendHtml($"<ul id=\"BackgroundNotificatorTasksContent\" class=\"dropdown-menu dropdown-menu2\" aria-labelledby=\"BackgroundTasks\" style=\"min-width: 25px !important; left: unset; right: -130px;\"></ul>");
            output.Content.AppendHtml("</div>");
            // The script tag follows the markup, so the elements above already exist when it runs.
            output.Content.AppendHtml("<script src=\"/js/background.js\"></script>");
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
