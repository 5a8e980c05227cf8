#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc;
    using QuataRo.Tariscope.WebAdministration.Resources;

    /// <summary>
    /// The rendering half of the subscribers page: heading and the subscribers table, read from
    /// Subscribers/Load.
    /// </summary>
    internal sealed partial class Views_Subscribers_Index
    {
        #pragma warning disable 1998
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            ViewBag.Title = Resource.Subscribers;
            WriteLiteral("<h1>");
            Write(Resource.Subscribers);
            WriteLiteral("</h1>\r\n<div id=\"abonentsTable\" data-load=\"");
            Write(Url.Action("Load", "Subscribers"));
            WriteLiteral("\"></div>\r\n<div id=\"abonentEdit\"></div>\r\n");
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
