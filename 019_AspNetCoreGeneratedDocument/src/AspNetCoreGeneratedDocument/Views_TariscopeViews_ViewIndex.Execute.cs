#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc;

    /// <summary>
    /// The rendering half of the data view page: the view's name as heading and its data table,
    /// read from TariscopeViews/Read for this view's name, type, owner and group.
    /// </summary>
    internal sealed partial class Views_TariscopeViews_ViewIndex
    {
        #pragma warning disable 1998
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            ViewBag.Title = Model.Name;
            WriteLiteral("<h1>");
            Write(Model.Name);
            WriteLiteral("</h1>\r\n<div data-load=\"");
            Write(Url.Action("ReadView", "TariscopeViewData", new { Name = Model.Name, Type = Model.ViewType, OwnerType = Model.OwnerType, OwnerName = Model.OwnerName, Group = Model.Group }));
            WriteLiteral("\"></div>\r\n");
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
