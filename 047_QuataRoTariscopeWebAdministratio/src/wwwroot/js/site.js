// Fills every element that has a data-load attribute with the HTML that its URL returns (through
// jQuery, so the scripts of the loaded view run), and then the data-load elements of that HTML;
// the containers in "keep" stay as they are.
function reloadData(root, keep) {
    keep = keep || $();
    $(root || document).find("[data-load]").not(keep).each(function () {
        var el = this;
        if ($(el).parentsUntil(root || document).filter("[data-load]").not(keep).length) return;
        fetch(el.getAttribute("data-load"), { credentials: "same-origin" })
            .then(function (r) { return r.text(); })
            .then(function (html) { $(el).html(html); reloadData(el); });
    });
}
reloadData();

// A form with the data-ajax attribute is sent in the background; its answer (JSON as text, HTML as
// HTML) is shown in the form's [data-result] element, or in an <output> after the form, and the
// page's data-load containers are loaded again, but for those that hold the form and its answer.
$(document).on("submit", "form[data-ajax]", function (e) {
    e.preventDefault();
    var form = this, data = new FormData(form), get = (form.getAttribute("method") || "get").toLowerCase() === "get";
    var url = get ? form.action + (form.action.indexOf("?") < 0 ? "?" : "&") + new URLSearchParams(data) : form.action;
    fetch(url, { method: get ? "GET" : "POST", body: get ? undefined : data, credentials: "same-origin" })
        .then(function (r) { return r.text().then(function (text) { return { type: r.headers.get("Content-Type") || "", text: text }; }); })
        .then(function (answer) {
            var box = $(form).find("[data-result]").first();
            if (!box.length) { box = $(form).next("output"); if (!box.length) box = $("<output>").insertAfter(form); }
            if (answer.type.indexOf("json") >= 0) box.text(JSON.stringify(JSON.parse(answer.text), null, 2)); else box.html(answer.text);
            reloadData(document, $(form).parents("[data-load]").add(box));
        });
});

// Settings views (parser configurations, widget settings) save through SendConfiguration: the
// named fields around the button, or the model given, go as JSON in "model" to the URL of the
// nearest data-save element, or for a widget to the dashboard's SaveConfiguration.
function configurationModel(el) {
    var box = $(el).closest('[data-save], .modal, form');
    var model = {};
    (box.length ? box : $(document)).find('input[name], select[name], textarea[name]').each(function () {
        if (this.type === 'hidden' && model.hasOwnProperty(this.name)) return;
        model[this.name] = this.type === 'checkbox' ? this.checked : $(this).val();
    });
    return model;
}

function SendConfiguration(el, model) {
    model = model || configurationModel(el);
    var widget = $(el).closest('[data-save], .modal, form, body').find('#widgetID').val();
    var url = $(el).closest('[data-save]').data('save') || (widget ? '/Dashboard/SaveConfiguration/' + widget : null);
    if (url) $.post(url, { model: typeof model === 'string' ? model : JSON.stringify(model) });
}
