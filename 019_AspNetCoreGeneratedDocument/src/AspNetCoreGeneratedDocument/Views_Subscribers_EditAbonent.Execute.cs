/*
 * Builds the subscriber edit page in one fixed pass. It writes a heading with the full name and
 * the fields from the _Grid partial, then one div per section, each filled by its section writers
 * in turn, and ends with a save-errors area. All output goes to one writer in call order, so each
 * writer's markup lands inside the div opened just before it.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc.Rendering;

    /// <summary>
    /// The rendering half of the subscriber card: the subscriber's fields, then each section that
    /// the other halves write (bundles, damages, linked subscriber, document types, documents,
    /// services, personal costs).
    /// </summary>
    internal sealed partial class Views_Subscribers_EditAbonent
    {
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("<h3>");
            // Model is dereferenced without a check, so a null Model throws here, right after the
            // <h3> is written.
            Write(Model.FullName);
            WriteLiteral("</h3>\r\n<div id=\"abonentFields\">\r\n");
            // The awaited partial gets the same Abonent as its model and is fully written before
            // the closing div.
            Write(await Html.PartialAsync("_Grid", Model));
            WriteLiteral("</div>\r\n<div id=\"abonentBundles\">\r\n");
            // Two writers share the bundles div, so their order here is the order of their markup
            // in the page.
            await WriteBundlesContentAsync();
            await RenderBundleSectionAsync();
            WriteLiteral("</div>\r\n<div id=\"abonentDamages\">\r\n");
            await RenderDamageSectionAsync();
            WriteLiteral("</div>\r\n<div id=\"abonentLinked\">\r\n");
            await RenderLinkedSectionAsync();
            WriteLiteral("</div>\r\n<div id=\"abonentDocuments\">\r\n");
            await RenderDocTypesSectionAsync();
            await RenderDocumentSectionAsync();
            WriteLiteral("</div>\r\n<div id=\"abonentServices\">\r\n");
            await RenderServiceSectionAsync();
            WriteLiteral("</div>\r\n<div id=\"abonentCosts\">\r\n");
            await RenderCostsHistoryTools();
            await RenderCostEditor();
            WriteLiteral("</div>\r\n<div id=\"abonentSaveErrors\">\r\n");
            await WriteSavedWithErrorsContentAsync();
            WriteLiteral("</div>\r\n");
        }
    }
}
#pragma warning restore 1591
