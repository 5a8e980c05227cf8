/*
 * Renders a Bootstrap modal with an address entry form: a hidden numeric ID input, an optional
 * Name field, eight suggestion-backed text fields from City to Flat, and up to three footer
 * buttons. Process appends HTML fragments in order, so opening and closing div tags must stay
 * balanced across calls. GetField builds each labelled input and, when dictionary values exist,
 * its datalist. Every element id is Prefix plus a suffix, e.g. Prefix "Office" gives Office_ID,
 * Office_City and Office_City_list.
 */
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using Microsoft.AspNetCore.Razor.TagHelpers;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.Encodings.Web;

namespace QuataRo.Tariscope.WebAdministration.TagHelpers
{
    /// <summary>
    /// By the default tag helper naming convention this matches an &lt;address-modal&gt; element,
    /// and each property is set from its kebab-case attribute, e.g. ButtonLeftText from
    /// button-left-text.
    /// </summary>
    public class AddressModal : TagHelper 
    {
        public string ModalId { get; set; }
        public string Title { get; set; }
        public string ButtonLeftId { get; set; }
        public string ButtonLeftText { get; set; }
        public string ButtonLeftType { get; set; }
        public string ButtonLeftDismis { get; set; }
        /// <summary>
        /// A non-blank value is inserted verbatim as attribute text in the button tag, e.g.
        /// "disabled" gives type="button" disabled class=...; the Center and Right variants work
        /// the same way.
        /// </summary>
        public string ButtonLeftDisabled{ get; set; }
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
        public string Prefix { get; set; }
        public bool ShowName { get; set; }

        public override void Process(TagHelperContext context, TagHelperOutput output)
        {
            output.TagName = "div";
            output.Attributes.SetAttribute("class", "modal fade");
            output.Attributes.SetAttribute("id", ModalId);
            output.Attributes.SetAttribute("role", "dialog");
            output.Content.AppendHtml("<div class=\"modal-dialog modal-lg\">");
            output.Content.AppendHtml("<div class=\"modal-content\"><div class=\"modal-header\">");
            output.Content.AppendHtml("<button type=\"button\" class=\"close\" data-dismiss=\"modal\">&times;</button>");
            output.Content.AppendHtml("<h4 class=\"modal-title\">" + Title + "</h4>");
            // A new manager is created and loaded on every render, and LoadDictionaries runs
            // before any GetValues call below.
            DictionaryManager DictionManager = new DictionaryManager();
            DictionManager.LoadDictionaries();
            output.Content.AppendHtml("</div><div class=\"modal-body\">");
            output.Content.AppendHtml("<div class=\"row\">");
            // Has no name attribute, so a plain form submit leaves it out; it is reachable by id
            // only.
            output.Content.AppendHtml("<input id=\"" + Prefix + "_ID\" type=\"number\" hidden/>");

            if (ShowName)
                output.Content.AppendHtml(GetField(Prefix + "_Name", Resource.Name, Resource.NamePlaceholder));

            // Address fields pass Col 6, giving col-md-6 so two fields share a grid row; the
            // Select query is deferred and runs inside GetField.
            output.Content.AppendHtml(GetField(Prefix + "_City", Resource.City, Resource.ViewCityPlaceholder,
                DictionManager.GetValues("City").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_ZipCode", Resource.ZipCode, Resource.ZipCodePlaceholder,
                DictionManager.GetValues("ZipCode").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_Area", Resource.Area, Resource.AreaPlaceholder,
                DictionManager.GetValues("Area").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_Street", Resource.Street, Resource.StreetPlaceholder,
                DictionManager.GetValues("Street").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_Building", Resource.Building, Resource.BuildingPlaceholder,
                DictionManager.GetValues("Building").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_House", Resource.House, Resource.HousePlaceholder,
                DictionManager.GetValues("House").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_Floor", Resource.Floor, Resource.FloorPlaceholder,
                DictionManager.GetValues("Floor").Select(item => item.Value), 6));

            output.Content.AppendHtml(GetField(Prefix + "_Flat", Resource.OfficeFlat, Resource.OfficeFlatPlaceholder,
                DictionManager.GetValues("Flat").Select(item => item.Value), 6));

            // Closes the row and opens the footer; each button is written only when its text is
            // non-blank, and "primary" as Type gives class btn btn-primary.
            output.Content.AppendHtml("</div><div class=\"text-right\"><div class=\"btn-group\">");
            if (!string.IsNullOrWhiteSpace(ButtonLeftText))
                output.Content.AppendHtml("<button id=\"" + ButtonLeftId + "\" type=\"button\" " +(string.IsNullOrWhiteSpace(ButtonLeftDisabled) ? "" : ButtonLeftDisabled) + " class=\"btn btn-" + ButtonLeftType + "\" data-dismiss=\"" + ButtonLeftDismis + "\">" + ButtonLeftText + "</button>");
            if (!string.IsNullOrWhiteSpace(ButtonCenterText))
                output.Content.AppendHtml("<button id=\"" + ButtonCenterId + "\" type=\"button\" " + (string.IsNullOrWhiteSpace(ButtonCenterDisabled) ? "" : ButtonCenterDisabled) + " class=\"btn btn-" + ButtonCenterType + "\" data-dismiss=\"" + ButtonCenterDismis + "\">" + ButtonCenterText + "</button>");
            if (!string.IsNullOrWhiteSpace(ButtonRightText))
                output.Content.AppendHtml("<button id=\"" + ButtonRightId + "\" type =\"button\" " + (string.IsNullOrWhiteSpace(ButtonRightDisabled) ? "" : ButtonRightDisabled) + " class=\"btn btn-" + ButtonRightType + "\" data-dismiss=\"" + ButtonRightDismis + "\">" + ButtonRightText + "</button>");

            // Closes btn-group, text-right, modal-body, modal-content and modal-dialog; the outer
            // modal div is this element itself.
            output.Content.AppendHtml("</div></div></div></div></div>");
            output.TagMode = TagMode.StartTagAndEndTag;
        }

        /// <summary>
        /// With null or empty Values no list attribute or datalist is emitted; Col 12 spans the
        /// full row.
        /// </summary>
        private string GetField(string ID, string Title, string Placeholder, IEnumerable<string> Values = null, int Col = 12) {
            var Output = new StringBuilder();
            // Count() and the later foreach each enumerate Values, so a deferred query runs twice.
            var IsData = Values != null && Values.Count() > 0;
            Output.Append($"<div class=\"col-md-{Col} form-group\">");
            Output.Append("<label>" + Title + "</label><input id=\"" + ID + "\" type=\"text\" name=\"" + ID + "\" class=\"form-control input-sm\" value=\"\" " + (IsData ? "list=\"" + ID + "_list\"" : "") + " placeholder=\"" + Placeholder + "\" />");
            if (IsData)
            {
                Output.Append("<datalist id=\"" + ID + "_list\">");
                foreach (var Value in Values)
                {
                    // A null entry becomes an empty option, and each value is HTML-encoded, unlike
                    // the label, id and placeholder concatenated above.
                    Output.Append( "<option value=\"" + HtmlEncoder.Default.Encode(Value ?? string.Empty) + "\" />");
                }
                Output.Append("</datalist>");
            }
            Output.Append("</div>");
            return Output.ToString();

        }
    }
}
