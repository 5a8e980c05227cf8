/*
 * Renders a call-tracing timeline as HTML from a list of TracerRecord entries, each carrying a
 * billing step, a step result and a Data payload. ExecuteAsync writes the markup from top to
 * bottom. For each stage it takes the first record of the relevant step, branches on its Result,
 * and writes localized resource text and links to admin pages, turning ids into names through the
 * injected CallsManager. Locals declared at the top carry state between stages: a flag from the
 * load stage gates every later stage, and provider ids found early feed rate links further down.
 * An empty list adds a notice below the timeline.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.Localization;
    using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using DbResource = QuataRo.Tariscope.WebAdministration.Resources.Resource;
    using Enums = QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;

    /// <summary>
    /// Ties a SHA-256 checksum to the path of the Razor source this page class renders, and the
    /// next attribute does the same for _ViewImports. ASP.NET Core's Razor hosting can compare
    /// these values with the files on disk to tell whether the page class still matches its
    /// sources.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"0830162db407ecb6ff035cce4df099bc53fe6de166ddeb77e11a2b06866948a8", @"/Views/CallTracing/TracingTable.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_CallTracing_TracingTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<TracerRecord>>
    {
        /// <summary>
        /// Injected service behind every name or id lookup on the page: provider, PBX, subscriber,
        /// note id, rate plan, destination, phone rate and category. Each call receives a record's
        /// Data cast to int, so these lookups expect the matching record to hold a boxed int. The
        /// Razor activator fills the property through RazorInject before ExecuteAsync runs, and the
        /// private setter keeps page code from replacing it.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public CallsManager callsManager { get; private set; }
        /// <summary>
        /// Standard helpers that every Razor page receives through RazorInject. Like callsManager,
        /// the framework assigns them before rendering, and their private setters leave that
        /// injection path as the only way they are set.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Typed to the page model, List&lt;TracerRecord&gt;, so expressions built through it see
        /// the same list that Model exposes.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<List<TracerRecord>> Html { get; private set; }
        /// <summary>
        /// Builds the whole response in one pass. Code blocks and literal writes interleave in
        /// source order, so a local set in an earlier stage (isCoreNotFailedToLoad, providerId,
        /// secondaryProviderId) is already settled when a later stage reads it. Moving a stage
        /// above the one that sets its input would change the links it writes. The method never
        /// awaits, so it completes synchronously inside the returned task.
        /// </summary>
        async public override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n");
#nullable restore
#line 9 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
  
    // Gate for the middle of the timeline. It starts false and becomes true only in the load
    // stage's fallback branch, and only when the model holds at least one record. Worked cases: a
    // list containing a NumberDialedLengthCheck record leaves it false, so only the load item and
    // the finish flag render. A non-empty list without either length-check step sets it true, and
    // every stage from call type to secondary tariff is written.
    bool isCoreNotFailedToLoad = false;
    // Main provider id read by every rate link below. It starts at 0. The provider search stage
    // sets it (test A, else test B), and the prefix stage may replace it (originate check, else
    // destination check). Example: test A yields 7 and the originate check yields 12, so the rate
    // link reads /ProvidesAndRates/Rates/12. If no step succeeded, the links end in /0.
    int providerId = 0;
    // Secondary (trunk) provider id, where null means neither trunk step succeeded. Only the
    // secondary tariff stage reads it, and it writes its rates link only when a value is present.
    int? secondaryProviderId = null;

#line default
#line hidden
#nullable disable
            // Static shell of the page: a row, a full-width column and the timeline container,
            // whose heading shows the result label followed by success or failure text.
            WriteLiteral("\r\n<div class=\"row\" style=\"padding-bottom: 1.5em;\">\r\n    <div class=\"col-md-12\">\r\n        <div class=\"timeline-container\">\r\n            <h1 class=\"project-name\">");
#nullable restore
#line 15 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                // Write HTML-encodes its argument, whereas WriteLiteral copies
                                // markup verbatim. Every localized resource and every record Data
                                // value on this page goes through Write, so angle brackets in such
                                // text appear as characters rather than as markup.
                                Write(DbResource.DBackupTableResult);

#line default
#line hidden
#nullable disable
            WriteLiteral(": ");
#nullable restore
#line 15 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                     // ViewBag is dynamic, so IsSuccess is read at run
                                                                     // time and must convert to bool for the conditional.
                                                                     // The chosen resource is lower-cased with the
                                                                     // current culture and written after the label and
                                                                     // colon.
                                                                     Write(ViewBag.IsSuccess ? DbResource.DBackupSuccess.ToLower() : DbResource.DBackupFail.ToLower());

#line default
#line hidden
#nullable disable
            // First timeline item: the data-loading stage. It is written whatever the model holds.
            WriteLiteral("</h1>\r\n            <div id=\"timeline\">\r\n                <div class=\"timeline-item\">\r\n                    <div class=\"timeline-content\">\r\n                        <h2>");
#nullable restore
#line 19 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                       Write(DbResource.DataLoading);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                        <p>\r\n");
#nullable restore
#line 21 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                             
                                // Icon state for the load stage, and after a reset for the
                                // provider stage as well. It starts as "error" so that both
                                // length-check failure branches keep it, and only the fallback
                                // branch clears it.
                                string timeStampClass = "error";
                                // The load stage tests only for the presence of a step, not its
                                // Result. NumberDialedLengthCheck is checked first, so if both
                                // length-check steps are present the first message wins and the
                                // extended one is never shown.
                                if (Model.Any(x => x.Step == Enums.BillingStepsEnum.NumberDialedLengthCheck))
                                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 24 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.DataLoadingDesc1Part1);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            // Opens an href attribute assembled from two values, which matches the count argument
            // 2. The numeric arguments are positions in the view source used for attribute
            // tracking and do not appear in the output. EndWriteAttribute closes the attribute
            // after that many WriteAttributeValue calls.
            BeginWriteAttribute("href", " href=\"", 1120, "\"", 1216, 2);
            // Literal path segment; the trailing true marks it as literal text that is written as
            // is.
            WriteAttributeValue("", 1127, "/Devices/Edit/", 1127, 14, true);
#nullable restore
#line 24 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
// Appends the Data of the CallDetectPBXIdByCalledNumber record, encoded because of the false flag,
// so the link reads /Devices/Edit/5 when that Data is 5. The record is dereferenced directly, so
// this branch expects that step to have been recorded alongside the length check.
WriteAttributeValue("", 1141, Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CallDetectPBXIdByCalledNumber).Data, 1141, 75, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // target=_blank opens the device page in a new tab, as every admin link in this
            // timeline does.
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 24 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                                                                                  // The sentence is split across three resource parts
                                                                                                                                                                                                                  // with the middle part as link text. Word order in
                                                                                                                                                                                                                  // each language is therefore fixed to part 1, then
                                                                                                                                                                                                                  // the linked part 2, then part 3.
                                                                                                                                                                                                                  Write(DbResource.DataLoadingDesc1Part2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a> ");
#nullable restore
#line 24 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                                                                                                                    Write(DbResource.DataLoadingDesc1Part3);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 25 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                }
                                else if (Model.Any(x => x.Step == Enums.BillingStepsEnum.NumberDialedLengthCheckExtended))
                                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 27 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.DataLoadingDesc2Part1);

#line default
#line hidden
#nullable disable
            // The extended length-check failure points to the account summary page instead of a
            // device page. No record data is involved.
            WriteLiteral(" <a href=\"/AccountSummary\" target=\"_blank\">");
#nullable restore
#line 27 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                       Write(DbResource.AccountSubscribers);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a> ");
#nullable restore
#line 27 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                      Write(DbResource.DataLoadingDesc2Part2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 28 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                }
                                else
                                {
                                    // This fallback also runs for an empty model, because neither
                                    // Any call matches. The Count check keeps the gate closed in
                                    // that case, so an empty list shows the loading text with a
                                    // plain icon and then only the empty notice further down.
                                    isCoreNotFailedToLoad = Model.Count > 0;
                                    // Clearing the class removes the error styling from the load
                                    // icon for every non-failure outcome, including the empty
                                    // list.
                                    timeStampClass = string.Empty;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 32 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.DataLoadingDesc3);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 33 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                }

#line default
#line hidden
#nullable disable
            WriteLiteral("                        </p>\r\n                    </div>\r\n                    <div");
            // Icon wrapper class built from two values: the stage's state string, then
            // timeline-icon with a space prefix. With "error" the result is "error timeline-icon".
            // With an empty string only the timeline-icon class remains.
            BeginWriteAttribute("class", " class=\"", 2121, "\"", 2153, 2);
            WriteAttributeValue("", 2129, timeStampClass, 2129, 10, false);
            WriteAttributeValue(" ", 2139, "timeline-icon", 2140, 14, true);
            EndWriteAttribute();
            // The database glyph marks the loading stage, and the state class written just before
            // it colours it.
            WriteLiteral(">\r\n                        <i class=\"fas fa-database fa-fw\"></i>\r\n                    </div>\r\n                </div>\r\n\r\n");
#nullable restore
#line 38 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                 // Everything from call type detection through secondary tariffication sits inside
                 // this block. When the gate is false, the output jumps straight to the finish
                 // flag.
                 if (isCoreNotFailedToLoad)
                {

#line default
#line hidden
#nullable disable
            // Call type and direction stage. Its icon has no state variable, so it never shows the
            // error style.
            WriteLiteral(@"                    <div class=""timeline-item"">
                        <div class=""timeline-icon"">
                            <i class=""fas fa-directions fa-fw""></i>
                        </div>
                        <div class=""timeline-content right"">
                            <h2>");
#nullable restore
#line 43 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.CallTypeDetection);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n                                ");
#nullable restore
#line 45 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.CallType);

#line default
#line hidden
#nullable disable
            WriteLiteral(": ");
#nullable restore
#line 45 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                           // The Data of the CallTypeDetect record is unboxed to
                                           // int and passed with the field key calltype to the
                                           // helper that returns a localized label. The cast
                                           // requires Data to hold a boxed int; a boxed long or a
                                           // string would raise InvalidCastException.
                                           Write(TariscopeViewHelper.GetLocalizedCallViewField("calltype", (int)Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CallTypeDetect).Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                            </p>\r\n                            <hr />\r\n                            <p>\r\n                                ");
#nullable restore
#line 48 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.CallDirection);

#line default
#line hidden
#nullable disable
            WriteLiteral(": ");
#nullable restore
#line 48 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                // Same lookup for the direction, keyed calldirection
                                                // and fed from the CallDirectionDetect record.
                                                Write(TariscopeViewHelper.GetLocalizedCallViewField("calldirection", (int)Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CallDirectionDetect).Data));

#line default
#line hidden
#nullable disable
            WriteLiteral(@"
                            </p>
                        </div>
                    </div>
");
            // Provider search stage: the main provider comes from the test steps and the secondary
            // provider from the trunk steps.
            WriteLiteral("                    <div class=\"timeline-item\">\r\n                        <div class=\"timeline-content\">\r\n                            <h2>");
#nullable restore
#line 53 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.SearchProvider);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 55 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // timeStampClass is reused here and reset, so the provider
                                    // icon ignores the load stage's state. Only a missing main
                                    // provider sets it back to error.
                                    timeStampClass = string.Empty;

                                    // Four lookups made once and shared by both halves of the
                                    // stage. Each picks the first record for its step in list
                                    // order, so a repeated step contributes only its first entry.
                                    TracerRecord providerTestA = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DetectProviderTestA);
                                    TracerRecord providerTestB = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DetectProviderTestB);
                                    TracerRecord providerTrunkA = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DetectProviderTrunkA);
                                    TracerRecord providerTrunkB = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DetectProviderTrunkB);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 63 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Test A takes precedence, and test B is consulted only when A
                                    // did not succeed. The winner's Data is unboxed into
                                    // providerId, which later rate links read unless the prefix
                                    // stage replaces it.
                                    if (providerTestA.Result == Enums.StepResultsEnum.Success)
                                    {
                                        providerId = (int)providerTestA.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 67 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchProviderMainProviderFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 67 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                       // The link goes to the general provider management
                                                                                                                                       // page; only the link text names the provider found.
                                                                                                                                       Write(callsManager.GetProviderName(providerId));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 68 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else if (providerTestB.Result == Enums.StepResultsEnum.Success)
                                    {
                                        providerId = (int)providerTestB.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 71 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchProviderMainProviderFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 71 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                       Write(callsManager.GetProviderName(providerId));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 72 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {
                                        // A missing main provider is the only outcome that marks
                                        // this icon. A missing secondary provider leaves it plain.
                                        timeStampClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 75 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchProviderMainProviderNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            // Builds the routes-and-gateways link from the PBX id recorded for the called number,
            // for example /Devices/RoutesGateways/5 when that Data is 5. The
            // CallDetectPBXIdByCalledNumber record is expected to be present here.
            BeginWriteAttribute("href", " href=\"", 5389, "\"", 5495, 2);
            WriteAttributeValue("", 5396, "/Devices/RoutesGateways/", 5396, 24, true);
#nullable restore
#line 75 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 5420, Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CallDetectPBXIdByCalledNumber).Data, 5420, 75, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 75 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                                                                                                                                               Write(DbResource.PbxRoutesAndGateways);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 76 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n\r\n                            <hr />\r\n\r\n                            <p>\r\n");
#nullable restore
#line 82 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Trunk A takes precedence over trunk B. The found id is kept
                                    // in secondaryProviderId for the secondary tariff stage, and
                                    // the name is looked up by casting the record's Data again,
                                    // which gives the same number.
                                    if (providerTrunkA.Result == Enums.StepResultsEnum.Success)
                                    {
                                        secondaryProviderId = (int)providerTrunkA.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 89 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchProviderMainSecondaryFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 89 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                      Write(callsManager.GetProviderName((int)providerTrunkA.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 90 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else if (providerTrunkB.Result == Enums.StepResultsEnum.Success)
                                    {
                                        secondaryProviderId = (int)providerTrunkB.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 93 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchProviderMainSecondaryFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 93 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                      Write(callsManager.GetProviderName((int)providerTrunkB.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 94 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 97 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     // A missing trunk provider is reported as plain text with no
                                     // link. Unlike the main provider, it gets no error styling,
                                     // and secondaryProviderId stays null.
                                     Write(DbResource.SearchProviderMainSecondaryNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 98 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                        <div");
            // Provider icon state. It is written after both paragraphs, so the main-provider
            // outcome decided above is already known.
            BeginWriteAttribute("class", " class=\"", 6868, "\"", 6905, 2);
            WriteAttributeValue("", 6876, timeStampClass, 6876, 15, false);
            WriteAttributeValue(" ", 6891, "timeline-icon", 6892, 14, true);
            EndWriteAttribute();
            WriteLiteral(">\r\n                            <i class=\"fas fa-globe fa-fw\"></i>\r\n                        </div>\r\n                    </div>\r\n");
            // Access code stage. It has no state variable, so its icon never shows the error
            // style.
            WriteLiteral(@"                    <div class=""timeline-item"">
                        <div class=""timeline-icon"">
                            <i class=""fas fa-lock-open fa-fw""></i>
                        </div>
                        <div class=""timeline-content right"">
                            <h2>");
#nullable restore
#line 109 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.AccessCodeProcessing);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 111 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // The name tracertRecord differs from tracerRecord below
                                    // because all code blocks on the page share the single
                                    // ExecuteAsync scope, where two locals with the same name
                                    // would not compile.
                                    TracerRecord tracertRecord = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.AccessCodeProcessingStep);

                                    if (tracertRecord.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 116 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         // The localized resource serves as a composite format
                                         // string, with the record's Data substituted for {0}. A
                                         // resource containing a higher placeholder index would
                                         // make string.Format throw FormatException.
                                         Write(string.Format(DbResource.AccessCodeProcessingApply, tracertRecord.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 117 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 120 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.AccessCodeProcessingNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 121 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                    </div>\r\n");
            // Linked PBX stage. Its icon has no state variable.
            WriteLiteral("                    <div class=\"timeline-item\">\r\n                        <div class=\"timeline-icon\">\r\n                            <i class=\"fas fa-network-wired fa-fw\"></i>\r\n                        </div>\r\n                        <div class=\"timeline-content\">\r\n                            <h2>");
#nullable restore
#line 132 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.LinkedPBXSearch);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 134 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    TracerRecord tracerRecord = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.LinkedPBXFound);

                                    // On success the stage links to the PBX edit page using Data
                                    // as the id and shows the PBX name. For example, Data 5 gives
                                    // /Devices/Edit/5.
                                    if (tracerRecord.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 138 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.LinkedPBXSearchFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 8925, "\"", 8961, 2);
            WriteAttributeValue("", 8932, "/Devices/Edit/", 8932, 14, true);
#nullable restore
#line 138 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 8946, tracerRecord.Data, 8946, 15, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 138 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                // Data is unboxed to int here to get the name, while
                                                                                                // the href above used its text form.
                                                                                                Write(callsManager.GetPBXName((int)tracerRecord.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 139 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 142 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.LinkedPBXSearchNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 143 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                    </div>\r\n");
            // Prefix stage. It first reports whether a prefix matched, then whether a prefix-based
            // check replaced the provider.
            WriteLiteral(@"                    <div class=""timeline-item"">
                        <div class=""timeline-icon"">
                            <i class=""fas fa-cut fa-fw""></i>
                        </div>
                        <div class=""timeline-content right"">
                            <h2>");
#nullable restore
#line 154 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.PrefixesProcessing);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 156 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // prefixRecord drives the branch. The Data written in the
                                    // success text comes from a second FirstOrDefault on the same
                                    // step, which returns the same first record.
                                    TracerRecord prefixRecord = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckPrefixes);

                                    if (prefixRecord.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 160 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrefixesProcessingFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 160 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                    Write(Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckPrefixes).Data);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 161 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 164 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrefixesProcessingNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 165 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                            <hr />\r\n                            <p>\r\n");
#nullable restore
#line 168 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // The originate check comes first and the destination check
                                    // second. A success here overwrites providerId from the
                                    // provider stage, so every rate and code link in the phone and
                                    // tariff stages points to this provider. When neither
                                    // succeeds, providerId keeps its earlier value.
                                    TracerRecord origionateCheckRecord = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckProviderFromNumberOriginate);
                                    TracerRecord destinationCheckRecord = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckProviderFromNumberDestination);

                                    if (origionateCheckRecord.Result == Enums.StepResultsEnum.Success)
                                    {
                                        providerId = (int)origionateCheckRecord.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 175 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrefixesProcessingProviderOverrided);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 175 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                         Write(callsManager.GetProviderName(providerId));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 176 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else if (destinationCheckRecord.Result == Enums.StepResultsEnum.Success)
                                    {
                                        providerId = (int)destinationCheckRecord.Data;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 179 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrefixesProcessingProviderOverrided);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 179 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                         Write(callsManager.GetProviderName(providerId));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 180 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 183 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrefixesProcessingProviderNotOverrided);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 184 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                    </div>\r\n");
            // Subscriber search stage. Side A comes from the originating number and side B from
            // the destination, each with its rate plan.
            WriteLiteral("                    <div class=\"timeline-item\">\r\n\r\n                        <div class=\"timeline-content\">\r\n                            <h2>");
#nullable restore
#line 194 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.SearchAbonents);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n");
#nullable restore
#line 195 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                             
                                // Starts empty and is set to error only when neither side ends
                                // with a usable subscriber. Worked cases: A found with a rate plan
                                // and B not found gives no error. A found without a rate plan and
                                // B not found gives error. A and B both found, with or without
                                // plans, gives no error. Neither found gives error.
                                string abonentIconClass = string.Empty;

                                // Four records read once: the two subscriber searches and the two
                                // rate plan detections. The plan records are consulted only after
                                // their side's subscriber was found.
                                TracerRecord originateAbonentSearch = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckAbonentFromNumberOriginate);
                                TracerRecord destinationAbonentSearch = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CheckAbonentFromNumberDestination);
                                TracerRecord abonetPrefix = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.OriginateRatePlanDetection);
                                TracerRecord destinationPrefix = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DestinationRatePlanDetection);

#line default
#line hidden
#nullable disable
            WriteLiteral("                            <p>\r\n");
#nullable restore
#line 203 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    if (originateAbonentSearch.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 206 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.AbonentA);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 13216, "\"", 13309, 4);
            WriteAttributeValue("", 13223, "/Subscribers/", 13223, 13, true);
#nullable restore
#line 206 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
// The subscriber link is built from four values: the /Subscribers/ path, the note id returned for
// the subscriber, a # sign, and the subscriber id as the fragment. With note id 3 and subscriber
// 42, the href is /Subscribers/3#42.
WriteAttributeValue("", 13236, callsManager.GetNoteIDOfAbonent((int)originateAbonentSearch.Data), 13236, 55, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue("", 13291, "#", 13291, 1, true);
#nullable restore
#line 206 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 13292, originateAbonentSearch.Data, 13292, 17, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 206 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                          Write(callsManager.GetAbonentName((int)originateAbonentSearch.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 207 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        // The rate plan line is nested under a found subscriber,
                                        // so a plan record is never reported for a side whose
                                        // subscriber search failed.
                                        if (abonetPrefix.Result == Enums.StepResultsEnum.Success)
                                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 209 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.RatePlanIs);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/RatePlanes\" target=\"_blank\">");
#nullable restore
#line 209 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                          Write(callsManager.GetRatePlanName((int)abonetPrefix.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 210 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                        else
                                        {
                                            // A missing plan marks the icon only if side B also
                                            // has no subscriber. A found B subscriber is enough to
                                            // keep the icon plain.
                                            if (destinationAbonentSearch.Result != Enums.StepResultsEnum.Success)
                                            {
                                                abonentIconClass = "error";
                                            }

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 216 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.SearchAbonentsRateNotSpecefiedPart1);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            // Same subscriber link as above, but the text says no rate plan is set, which points
            // the reader to that subscriber's record.
            BeginWriteAttribute("href", " href=\"", 14154, "\"", 14247, 4);
            WriteAttributeValue("", 14161, "/Subscribers/", 14161, 13, true);
#nullable restore
#line 216 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 14174, callsManager.GetNoteIDOfAbonent((int)originateAbonentSearch.Data), 14174, 55, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue("", 14229, "#", 14229, 1, true);
#nullable restore
#line 216 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 14230, originateAbonentSearch.Data, 14230, 17, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 216 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                          Write(DbResource.SearchAbonentsRateNotSpecefiedPart2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 217 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                    }
                                    else
                                    {
                                        // Side A not found marks the icon only when side B failed
                                        // as well.
                                        if (destinationAbonentSearch.Result != Enums.StepResultsEnum.Success)
                                        {
                                            abonentIconClass = "error";
                                        }

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 223 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchAbonentsNotFoundA);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 224 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                            <hr />\r\n                            <p>\r\n");
#nullable restore
#line 227 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Side B mirrors side A, using the destination records and the
                                    // same /Subscribers/{note id}#{id} link shape.
                                    if (destinationAbonentSearch.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 230 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.AbonentB);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 15100, "\"", 15189, 4);
            WriteAttributeValue("", 15107, "/Subscribers/", 15107, 13, true);
#nullable restore
#line 230 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 15120, callsManager.GetNoteIDOfAbonent((int)destinationAbonentSearch.Data), 15120, 53, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue("", 15173, "#", 15173, 1, true);
#nullable restore
#line 230 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 15174, destinationAbonentSearch.Data, 15174, 15, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 230 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                     Write(callsManager.GetAbonentName((int)destinationAbonentSearch.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 231 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        if (destinationPrefix.Result == Enums.StepResultsEnum.Success)
                                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 233 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.RatePlanIs);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/RatePlanes\" target=\"_blank\">");
#nullable restore
#line 233 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                           Write(callsManager.GetRatePlanName((int)destinationPrefix.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 234 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                        else
                                        {
                                            // Mirror rule: a missing B plan marks the icon only if
                                            // side A has no subscriber either.
                                            if (originateAbonentSearch.Result != Enums.StepResultsEnum.Success)
                                            {
                                                abonentIconClass = "error";
                                            }

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 240 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.SearchAbonentsRateNotSpecefiedPart1);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 16030, "\"", 16119, 4);
            WriteAttributeValue("", 16037, "/Subscribers/", 16037, 13, true);
#nullable restore
#line 240 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 16050, callsManager.GetNoteIDOfAbonent((int)destinationAbonentSearch.Data), 16050, 53, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue("", 16103, "#", 16103, 1, true);
#nullable restore
#line 240 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 16104, destinationAbonentSearch.Data, 16104, 15, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 240 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                                          Write(DbResource.SearchAbonentsRateNotSpecefiedPart2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 241 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                    }
                                    else
                                    {
                                        // Side B not found marks the icon only when side A failed
                                        // too.
                                        if (originateAbonentSearch.Result != Enums.StepResultsEnum.Success)
                                        {
                                            abonentIconClass = "error";
                                        }

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 247 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.SearchAbonentsNotFoundB);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 248 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                        <div");
            BeginWriteAttribute("class", " class=\"", 16786, "\"", 16822, 2);
            // The subscriber icon state is written last, after both sides have had a chance to set
            // it.
            WriteAttributeValue("", 16794, abonentIconClass, 16794, 14, false);
            WriteAttributeValue(" ", 16808, "timeline-icon", 16809, 14, true);
            EndWriteAttribute();
            WriteLiteral(">\r\n                            <i class=\"fas fa-user-friends fa-fw\"></i>\r\n                        </div>\r\n                    </div>\r\n");
            // Phone code stage: the destination code and rate for each number, then the optional
            // call type and category overrides.
            WriteLiteral(@"                    <div class=""timeline-item"">
                        <div class=""timeline-content right"">
                            <h2>");
#nullable restore
#line 257 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.PhoneCodesSearch);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n");
#nullable restore
#line 258 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                             
                                // Starts empty. It is set to error when a code is found without a
                                // rate, or when a code is missing although the other side's
                                // subscriber was found. A missing code with no subscriber on the
                                // other side either is reported without error styling.
                                string phoneIconClass = string.Empty;
                                // Six records read once. The rate records are consulted only after
                                // their side's code was found, and the two override records drive
                                // the optional paragraphs at the end of the stage.
                                TracerRecord numberACode = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CodeDetectProcessA);
                                TracerRecord numberARate = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.OriginatePhoneNumberResolveRate);
                                TracerRecord numberBCode = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.CodeDetectProcessB);
                                TracerRecord numberBRate = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.DestinationPhoneNumberResolveRate);
                                TracerRecord setResultCallType = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.OverrideCallType);
                                TracerRecord setCallCategory = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.OverrideCallCategory);

#line default
#line hidden
#nullable disable
            WriteLiteral("                            <p>\r\n");
#nullable restore
#line 269 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    if (numberACode.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 272 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeA);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/TelephoneCodes\" target=\"_blank\">");
#nullable restore
#line 272 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                    // Code found: Data is unboxed to an id and turned
                                                                                                    // into a destination name.
                                                                                                    Write(callsManager.GetDestinationName((int)numberACode.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 273 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        if (numberARate.Result == Enums.StepResultsEnum.Success)
                                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 275 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.RateIs);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            // The rate link points at the current providerId, not at anything in the rate record,
            // so it follows whichever provider the provider or prefix stage chose last. For
            // example, providerId 12 gives /ProvidesAndRates/Rates/12, and the link text is the
            // rate name taken from numberARate.
            BeginWriteAttribute("href", " href=\"", 18581, "\"", 18623, 2);
            WriteAttributeValue("", 18588, "/ProvidesAndRates/Rates/", 18588, 24, true);
#nullable restore
#line 275 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 18612, providerId, 18612, 11, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 275 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                       Write(callsManager.GetPhoneRateName((int)numberARate.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 276 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                        else
                                        {
                                            phoneIconClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 279 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PhoneCodesSearchNoRate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 18982, "\"", 19025, 2);
            // Without a rate, the reader is sent to that provider's destination codes at
            // /TelephoneCodes/Provider/{providerId}.
            WriteAttributeValue("", 18989, "/TelephoneCodes/Provider/", 18989, 25, true);
#nullable restore
#line 279 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 19014, providerId, 19014, 11, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 279 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                       Write(DbResource.DestinationCodes);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 280 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                    }
                                    else if (destinationAbonentSearch.Result == Enums.StepResultsEnum.Success)
                                    {
                                        // Runs when code A is missing but side B's subscriber was
                                        // found. It is marked as error and points to the common
                                        // telephone codes, while the final else reports the
                                        // missing code plainly.
                                        phoneIconClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 284 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeANotFoundExtended);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/TelephoneCodes\" target=\"_blank\">");
#nullable restore
#line 284 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                       Write(DbResource.CommonTelephoneCodes);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 285 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 288 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeANotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 289 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                            <hr />\r\n                            <p>\r\n");
#nullable restore
#line 292 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Side B mirrors side A, with its extended not-found message
                                    // tied to side A's subscriber search.
                                    if (numberBCode.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 295 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeB);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/TelephoneCodes\" target=\"_blank\">");
#nullable restore
#line 295 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                    Write(callsManager.GetDestinationName((int)numberBCode.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 296 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        if (numberBRate.Result == Enums.StepResultsEnum.Success)
                                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 298 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.RateIs);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 20351, "\"", 20393, 2);
            WriteAttributeValue("", 20358, "/ProvidesAndRates/Rates/", 20358, 24, true);
#nullable restore
#line 298 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 20382, providerId, 20382, 11, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 298 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                       Write(callsManager.GetPhoneRateName((int)numberBRate.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a></span>\r\n");
#nullable restore
#line 299 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                        else
                                        {
                                            phoneIconClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 302 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PhoneCodesSearchNoRate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 20749, "\"", 20792, 2);
            WriteAttributeValue("", 20756, "/TelephoneCodes/Provider/", 20756, 25, true);
#nullable restore
#line 302 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 20781, providerId, 20781, 11, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 302 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                       Write(DbResource.DestinationCodes);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 303 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                    }
                                    else if (originateAbonentSearch.Result == Enums.StepResultsEnum.Success)
                                    {
                                        // Code B missing while side A's subscriber was found:
                                        // error styling and a pointer to the common codes, as on
                                        // side A.
                                        phoneIconClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 307 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeBNotFoundExtended);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/TelephoneCodes\" target=\"_blank\">");
#nullable restore
#line 307 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                       Write(DbResource.CommonTelephoneCodes);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 308 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 311 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCodeBNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 312 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n\r\n");
#nullable restore
#line 315 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                             
                                // The call type override paragraph and its separator appear only
                                // on success. There is no not-found text for this step.
                                if (setResultCallType.Result == Enums.StepResultsEnum.Success)
                                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                <hr />\r\n                                <p>\r\n                                    <span>");
#nullable restore
#line 319 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCallTypeReplace);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 319 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                           // The overriding call type is localized through the
                                                                           // same helper and calltype key as in the detection
                                                                           // stage.
                                                                           Write(TariscopeViewHelper.GetLocalizedCallViewField("calltype", (int)setResultCallType.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral(".</span>\r\n                                </p>\r\n");
#nullable restore
#line 321 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 323 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                             
                                // Category override paragraph. It is likewise written only on
                                // success, with the category name resolved from Data.
                                if (setCallCategory.Result == Enums.StepResultsEnum.Success)
                                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                <hr />\r\n                                <p><span>");
#nullable restore
#line 326 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.PhoneCodesSearchCallCategory);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/Categories\" target=\"_blank\">");
#nullable restore
#line 326 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                           Write(callsManager.GetCategoryName((int)setCallCategory.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span></p>\r\n");
#nullable restore
#line 327 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                        </div>\r\n                        <div");
            BeginWriteAttribute("class", " class=\"", 22501, "\"", 22538, 2);
            WriteAttributeValue("", 22509, phoneIconClass, 22509, 15, false);
            WriteAttributeValue(" ", 22524, "timeline-icon", 22525, 14, true);
            EndWriteAttribute();
            WriteLiteral(">\r\n                            <i class=\"fas fa-phone fa-fw\"></i>\r\n                        </div>\r\n                    </div>\r\n");
            // Category-with-subscriber stage. Its icon has no state variable.
            WriteLiteral("                    <div class=\"timeline-item\">\r\n                        <div class=\"timeline-icon\">\r\n                            <i class=\"fas fa-user-edit fa-fw\"></i>\r\n                        </div>\r\n                        <div class=\"timeline-content\">\r\n                            <h2>");
#nullable restore
#line 338 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.CallCategoryWithAbonent);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 340 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Looked up once and used both for the branch and for the
                                    // category name.
                                    TracerRecord setCategoryWithAbonent = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.OverrideCallCategoryAbonent);
                                
#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 342 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    if (setCategoryWithAbonent.Result == Enums.StepResultsEnum.Success)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 345 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.CallCategoryWithAbonentFound);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/Categories\" target=\"_blank\">");
#nullable restore
#line 345 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                           Write(callsManager.GetCategoryName((int)setCategoryWithAbonent.Data));

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 346 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                    <span>");
#nullable restore
#line 349 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                     Write(DbResource.CallCategoryWithAbonentNotFound);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 350 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                    </div>\r\n");
            WriteLiteral(@"                    <div class=""timeline-item"">
                        <div class=""timeline-content right"">
                            <h2>");
#nullable restore
#line 359 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.PrimaryCallTariffication);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 361 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Unlike the other state strings, this one starts as error and
                                    // is cleared only when the tariff record's Result is
                                    // TracerRecordOnly. A ProviderDisabled result therefore keeps
                                    // the error style here, while the secondary stage below leaves
                                    // it plain.
                                    string primaryTarifIconClass = "error";
                                    TracerRecord setTariffA = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.PrimaryTariffcationEnd);

                                    // In this stage the cost-found outcome is signalled by
                                    // TracerRecordOnly rather than Success. Data holds the cost,
                                    // which is written after the label in its text form.
                                    if (setTariffA.Result == Enums.StepResultsEnum.TracerRecordOnly)
                                    {
                                        primaryTarifIconClass = string.Empty;

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 367 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.PrimaryCallTarifficationNewCost);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 367 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                        Write(setTariffA.Data);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 368 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else if (setTariffA.Result == Enums.StepResultsEnum.ProviderDisabled)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 370 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         // A disabled provider points to provider management
                                         // instead of to a rate page.
                                         Write(DbResource.PrimaryCallTarifficationDisabled);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 370 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                    Write(DbResource.ProvidersManagement);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 371 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 374 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         // Any other result means a zero rate, and the message
                                         // links to the current providerId's rates, for example
                                         // /ProvidesAndRates/Rates/12.
                                         Write(DbResource.RateZero);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 374 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                        Write(DbResource.RateZeroPart1);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 25201, "\"", 25243, 2);
            WriteAttributeValue("", 25208, "/ProvidesAndRates/Rates/", 25208, 24, true);
#nullable restore
#line 374 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 25232, providerId, 25232, 11, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 374 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                       Write(DbResource.ProviderRates);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a> ");
#nullable restore
#line 374 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                          Write(DbResource.RateZeroPart2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 375 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                        <div");
            BeginWriteAttribute("class", " class=\"", 25489, "\"", 25532, 2);
            WriteAttributeValue("", 25497, primaryTarifIconClass, 25497, 21, false);
            WriteAttributeValue(" ", 25518, "timeline-icon", 25519, 14, true);
            EndWriteAttribute();
            WriteLiteral(">\r\n                            <i");
            // The glyph class is assembled from four values: fas; then fa- with a space prefix;
            // then the IC_MONEY resource with no prefix, so it joins fa- into one class name; then
            // fa-fw. Whatever IC_MONEY holds becomes the part after fa-.
            BeginWriteAttribute("class", " class=\"", 25566, "\"", 25605, 4);
            WriteAttributeValue("", 25574, "fas", 25574, 3, true);
            WriteAttributeValue(" ", 25577, "fa-", 25578, 4, true);
#nullable restore
#line 376 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
WriteAttributeValue("", 25581, DbResource.IC_MONEY, 25581, 18, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue(" ", 25599, "fa-fw", 25600, 6, true);
            EndWriteAttribute();
            WriteLiteral("></i>\r\n                        </div>\r\n                    </div>\r\n");
            WriteLiteral("                    <div class=\"timeline-item\">\r\n                        <div class=\"timeline-content\">\r\n                            <h2>");
#nullable restore
#line 383 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                           Write(DbResource.SecondaryCallTariffication);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h2>\r\n                            <p>\r\n");
#nullable restore
#line 385 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                 
                                    // Starts empty and turns to error only in the zero-rate
                                    // branch.
                                    string secondaryTarifIconClass = string.Empty;
                                    TracerRecord setTariffB = Model.FirstOrDefault(x => x.Step == Enums.BillingStepsEnum.SecondaryTariffcationEnd);

                                    // Same result coding as the primary stage: TracerRecordOnly
                                    // carries the new cost in Data.
                                    if (setTariffB.Result == Enums.StepResultsEnum.TracerRecordOnly)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 390 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.SecondaryCallTarifficationNewCost);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 390 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                          Write(setTariffB.Data);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 391 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else if (setTariffB.Result == Enums.StepResultsEnum.ProviderDisabled)
                                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 393 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.SecondaryCallTarifficationDisabled);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a href=\"/ProvidesAndRates/Management\" target=\"_blank\">");
#nullable restore
#line 393 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                      Write(DbResource.ProvidersManagement);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a>.</span>\r\n");
#nullable restore
#line 394 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                    }
                                    else
                                    {
                                        // Only the zero-rate outcome marks this icon.
                                        // ProviderDisabled stays plain here.
                                        secondaryTarifIconClass = "error";

#line default
#line hidden
#nullable disable
            WriteLiteral("                                        <span>");
#nullable restore
#line 397 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                         Write(DbResource.RateZero);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 398 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        // The rates link needs a trunk provider. When none was
                                        // found, the zero-rate line stands alone, without the
                                        // part-one text or link.
                                        if (secondaryProviderId.HasValue)
                                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                                            <span>");
#nullable restore
#line 400 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                             Write(DbResource.RateZeroPart1);

#line default
#line hidden
#nullable disable
            WriteLiteral(" <a");
            BeginWriteAttribute("href", " href=\"", 27178, "\"", 27221, 2);
            WriteAttributeValue("", 27185, "/ProvidesAndRates/Rates/", 27185, 24, true);
#nullable restore
#line 400 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
// secondaryProviderId has a value inside this branch, so the href ends with that number, for
// example /ProvidesAndRates/Rates/9.
WriteAttributeValue("", 27209, secondaryProviderId, 27209, 12, false);
#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" target=\"_blank\">");
#nullable restore
#line 400 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                             Write(DbResource.ProviderRates);

#line default
#line hidden
#nullable disable
            WriteLiteral("</a> ");
#nullable restore
#line 400 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                                                                                                Write(DbResource.RateZeroPart2);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n");
#nullable restore
#line 401 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                        }
                                    }
                                
#line default
#line hidden
#nullable disable
            WriteLiteral("                            </p>\r\n                        </div>\r\n                        <div");
            BeginWriteAttribute("class", " class=\"", 27510, "\"", 27555, 2);
            WriteAttributeValue("", 27518, secondaryTarifIconClass, 27518, 23, false);
            WriteAttributeValue(" ", 27541, "timeline-icon", 27542, 14, true);
            EndWriteAttribute();
            WriteLiteral(">\r\n                            <i");
            BeginWriteAttribute("class", " class=\"", 27589, "\"", 27628, 4);
            WriteAttributeValue("", 27597, "fas", 27597, 3, true);
            WriteAttributeValue(" ", 27600, "fa-", 27601, 4, true);
#nullable restore
#line 405 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
// Same four-part glyph class as in the primary stage, so both tariff icons change together if
// IC_MONEY changes.
WriteAttributeValue("", 27604, DbResource.IC_MONEY, 27604, 18, false);

#line default
#line hidden
#nullable disable
            WriteAttributeValue(" ", 27622, "fa-fw", 27623, 6, true);
            EndWriteAttribute();
            WriteLiteral("></i>\r\n                        </div>\r\n                    </div>\r\n");
#nullable restore
#line 407 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                    }

#line default
#line hidden
#nullable disable
            // The finish flag and the closing divs are written whether or not the gate opened, so
            // the timeline always ends with this item.
            WriteLiteral("                <div class=\"timeline-item\">\r\n                    <div class=\"timeline-icon\">\r\n                        <i class=\"fas fa-flag-checkered fa-fw\"></i>\r\n                    </div>\r\n                </div>\r\n            </div>\r\n        </div>\r\n    </div>\r\n</div>\r\n\r\n\r\n");
#nullable restore
#line 419 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
 // An empty model leaves the gate closed and adds a centred notice below the timeline. By this
 // point the load stage has already written its fallback text.
 if (Model.Count == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 421 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
                                                   Write(DbResource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 422 "C:\Users\developer\Documents\Git\Soft-ElvoTec-TariscopeWeby\Views\CallTracing\TracingTable.cshtml"
}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
