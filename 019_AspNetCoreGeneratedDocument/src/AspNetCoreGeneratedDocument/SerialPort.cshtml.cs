/*
 * Renders the body of a modal dialog that edits serial-port connection settings for a
 * SerialSourceSettings model and posts the choices back as a form. ExecuteAsync writes the markup
 * in document order: a header, then a form holding an anti-forgery token, six drop-down lists, a
 * discard-nulls toggle and two buttons. Port names, baud rates and data bits come from ViewBag
 * entries that the controller must set before rendering. Parity, stop bits and handshaking options
 * are fixed in the page. The injected Html helper binds each control to a model property, so the
 * current model values decide which option starts selected.
 */
namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;

    /// <summary>
    /// Each attribute pairs a SHA-256 hash with a view source path, linking this class to
    /// SerialPort.cshtml and to the _ViewImports.cshtml it depends on.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"df133db978c5484ff1cb4de58c21c65218a6c89337c4d58231269f03b6c20183", @"/Views/HotelSystem/ConnectionSettings/SerialPort.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_HotelSystem_ConnectionSettings_SerialPort : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Models.CallExport.SerialSourceSettings>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Writes the whole page synchronously; with no await, the returned task is already
        /// complete when the method ends.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral(@"
<div class=""modal-header"">
    <h4>");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsTitle);
            WriteLiteral(" (");
            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SerialPort);
            WriteLiteral(@")</h4>
</div>
<div class=""modal-body"">

");
            // Null action and controller make the form post back to the route that served this
            // page, and the anonymous object becomes a connectionTypeForm attribute on the form
            // tag. Disposing the form at the end of the using block writes the closing form tag,
            // so every control below must be written inside this block to be posted.
            using (Html.BeginForm(null ,null, FormMethod.Post, new { connectionTypeForm = "connectionTypeForm"}))
            {
                // Emits the hidden anti-forgery field inside the form so the POST carries a token
                // that can be validated.
                Write(Html.AntiForgeryToken());
                WriteLiteral(@"        <div class=""form-group col-md-6"">
            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsPort);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> data = new List<SelectListItem>();

                // ViewBag.Ports is dynamic, and each item goes straight into Text and Value
                // without ToString, so its entries need to be strings. A missing ViewBag entry
                // makes this loop throw at runtime.
                foreach (var item in ViewBag.Ports)
                {
                    data.Add(new SelectListItem() { Text = item, Value = item });
                }
                // The "Value" and "Text" names tell the list which SelectListItem properties
                // supply each option's value and label.
                var selectList = new SelectList(data, "Value", "Text");

                
                WriteLiteral("            ");
                // DropDownListFor marks the option whose value matches the model's PortName as
                // selected, so a PortName of "COM3" selects the "COM3" option. The null option
                // label means no blank first entry is added.
                Write(Html.DropDownListFor(model => model.PortName, selectList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-group col-md-6\">\r\n            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsBaudRate);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> portBaudRate = new List<SelectListItem>();

                // Unlike ports, baud rates are turned into text with ToString, so numeric entries
                // work; a model BaudRate of 9600 matches the option whose value is "9600".
                foreach (var item in ViewBag.BoundRate)
                {
                    portBaudRate.Add(new SelectListItem() { Text = item.ToString(), Value = item.ToString() });
                }
                var portBaudRateList = new SelectList(portBaudRate, "Value", "Text");
                
                
                WriteLiteral("            ");
                Write(Html.DropDownListFor(model => model.BaudRate, portBaudRateList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-group col-md-6\">\r\n            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsDataBits);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> dataBitsArray = new List<SelectListItem>();

                // Data bits follow the same ToString pattern as baud rates, so the model's
                // DataBits value is compared as text against each option.
                foreach (var item in ViewBag.DataBits)
                {
                    dataBitsArray.Add(new SelectListItem() { Text = item.ToString(), Value = item.ToString() });
                }
                var dataBitsList = new SelectList(dataBitsArray, "Value", "Text");

                
                
                WriteLiteral("            ");
                Write(Html.DropDownListFor(model => model.DataBits, dataBitsList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-group col-md-6\">\r\n            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParity);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> parityArray = new List<SelectListItem>();
                // Parity posts the strings "0" to "4", each paired with a localized label, so the
                // Parity property receives the number and not the label text.
                parityArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityNone, Value = "0" });
                parityArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityOdd, Value = "1" });
                parityArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityEven, Value = "2" });
                parityArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityMark, Value = "3" });
                parityArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParitySpace, Value = "4" });
                var parityList = new SelectList(parityArray, "Value", "Text");
                
                WriteLiteral("            ");
                Write(Html.DropDownListFor(model => model.Parity, parityList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-group col-md-6\">\r\n            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsStopBits);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> stopBitsArray = new List<SelectListItem>();
                // The first stop-bits entry takes its label from the parity None resource. Shown
                // text and posted value differ for the last entry: choosing "1.5" posts "3".
                stopBitsArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityNone, Value = "0" });
                stopBitsArray.Add(new SelectListItem() { Text = "1", Value = "1" });
                stopBitsArray.Add(new SelectListItem() { Text = "2", Value = "2" });
                stopBitsArray.Add(new SelectListItem() { Text = "1.5", Value = "3" });
                var stopBitsList = new SelectList(stopBitsArray, "Value", "Text");
                
                WriteLiteral("            ");
                Write(Html.DropDownListFor(model => model.StopBits, stopBitsList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-group col-md-6\">\r\n            <label>");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsHandshake);
                WriteLiteral("</label>\r\n");
                
                List<SelectListItem> handshakingArray = new List<SelectListItem>();
                // Handshaking likewise posts "0" to "3"; only the first label is localized, and
                // the others are fixed English names.
                handshakingArray.Add(new SelectListItem() { Text = QuataRo.Tariscope.WebAdministration.Resources.Resource.SettingsParityNone, Value = "0" });
                handshakingArray.Add(new SelectListItem() { Text = "XOnXOff", Value = "1" });
                handshakingArray.Add(new SelectListItem() { Text = "RequestToSend", Value = "2" });
                handshakingArray.Add(new SelectListItem() { Text = "RequestToSendXOnXOff", Value = "3" });
                var handshakingList = new SelectList(handshakingArray, "Value", "Text");
                
                WriteLiteral("            ");
                Write(Html.DropDownListFor(model => model.Handshaking, handshakingList, null, new { @class = "form-control" }));
                WriteLiteral("\r\n        </div>\r\n");
                WriteLiteral("        <div class=\"form-check col-md-12\" style=\"margin-top:5px;\">\r\n            ");
                // The checkbox is hidden by its class, and the switch label below points at the id
                // DiscardNulls, so clicking the label toggles it. CheckBoxFor also writes a hidden
                // false input, so an unchecked box still posts DiscardNull as false.
                Write(Html.CheckBoxFor(model => model.DiscardNull, new { @class = "hidden", id = "DiscardNulls" }));
                WriteLiteral("\r\n            <label class=\"switch\" for=\"DiscardNulls\" style=\"margin-bottom: 0; margin-top: 0;\"></label>\r\n            <span style=\"margin-left:5px;\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.PortDiscardNulls);
                WriteLiteral("</span>\r\n        </div>\r\n");
                // The submit button posts the form; the second button only closes the modal
                // through data-dismiss and sends nothing.
                WriteLiteral("        <div class=\"text-right\" style=\"padding-right: 15px;\">\r\n            <button type=\"submit\" id=\"DeleteConfirmHistory\" class=\"btn btn-success\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);
                WriteLiteral("</button>\r\n            <button type=\"button\" class=\"btn btn-default\" data-dismiss=\"modal\">");
                Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.TaxDeleteBtnNo);
                WriteLiteral("</button>\r\n        </div>\r\n");
            }
            // This is written after the using block, so it closes the modal-body div outside the
            // form.
            WriteLiteral("</div>");
        }
        #pragma warning restore 1998
        /// <summary>
        /// The framework sets these injected helpers when it activates the page, before
        /// ExecuteAsync runs.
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
        /// Typed to SerialSourceSettings, so the model =&gt; model.X lambdas above are checked
        /// against that class.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<QuataRo.Tariscope.WebAdministration.Models.CallExport.SerialSourceSettings> Html { get; private set; }
    }
}
#pragma warning restore 1591
