/*
 * Returns a sort-direction icon for a column header when that column is the current sort column,
 * ignoring case. For example, "Name" against "name" with IsAsc true gives the up icon, and any
 * other column gives empty markup.
 */
using System;

using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Html;
using Microsoft.AspNetCore.Mvc.Rendering;
using QuataRo.Tariscope.WebAdministration.Models;
using Microsoft.Extensions.Configuration;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class TariscopeSortHelper
    {
        public static HtmlString AddSortMark(this IHtmlHelper html, string ThisElementName, string SortElementName, bool IsAsc)
        {
            string r = "";
            if (ThisElementName.ToLower() == SortElementName.ToLower())
            {
                r = IsAsc ? "<i class='fas fa-sort-numeric-up'></i>" : "<i class='fas fa-sort-numeric-down'></i>";
            }
            return new HtmlString(r);

        }
    }
}
