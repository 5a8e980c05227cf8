/*
 * Tag helper that renders a list item which opens the personal-area issues page on click and shows
 * the signed-in abonent's notification count as a badge. The count comes from IssueManager for the
 * Abonent stored in HttpContext.Items["User"], so an earlier step of the request must have placed
 * an Abonent there. With ShowIf set to false, only an empty li is written.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Razor.TagHelpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    public class AbonentIssueCard : TagHelper
    {
        private readonly IssueManager issueManager;
        private readonly IHttpContextAccessor httpContextAccessor;

        public bool? ShowIf { get; set; }

        public AbonentIssueCard(IssueManager issueManager, IHttpContextAccessor httpContextAccessor)
        {

            this.issueManager = issueManager;
            this.httpContextAccessor = httpContextAccessor;
        }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "li";
            // An absent show-if attribute leaves ShowIf null, which counts the same as true.
            if (ShowIf == null || ShowIf == true)
            {
                output.Attributes.SetAttribute("class", "dropdown messages-menu");
                output.Attributes.SetAttribute("onclick", "window.open('/PersonalArea/Service/Issues', '_parent');");

                // This is a hard cast: a missing User item, or one of another type, throws here
                // and the tag fails to render.
                int count = issueManager.GetNotificationCount(((Abonent)httpContextAccessor.HttpContext.Items["User"]).ID);

                output.Content.AppendHtml("<div class=\"rightBtn btn\" style=\"position: relative;\">");
                output.Content.AppendHtml("<div style=\"margin-top: 5px;\" data-toggle=\"dropdown\" aria-haspopup=\"true\" aria-expanded=\"false\">");
                output.Content.AppendHtml(@"<i class=""fas fa-comment fa-2x"" style=""color: whitesmoke;""></i>");
                // The badge appears only for positive counts; for example, 3 renders a badge
                // reading 3, and 0 renders just the icon.
                if (count > 0)
                {
                    output.Content.AppendHtml($"<span class=\"layers-counter\">{count}</span>");
                }
                output.Content.AppendHtml("</div></div>");
            }
            // Forces explicit start and end tags even when the element was written self-closing in
            // the view.
            output.TagMode = TagMode.StartTagAndEndTag;
        }
    }
}
