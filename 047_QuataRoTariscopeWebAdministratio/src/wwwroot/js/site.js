// Fills every element that has a data-load attribute with the HTML that its URL returns (through
// jQuery, so the scripts of the loaded view run).
document.querySelectorAll("[data-load]").forEach(function (el) {
    fetch(el.getAttribute("data-load"), { credentials: "same-origin" })
        .then(function (r) { return r.text(); })
        .then(function (html) { $(el).html(html); });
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
