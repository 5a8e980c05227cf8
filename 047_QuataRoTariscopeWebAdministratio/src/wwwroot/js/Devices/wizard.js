// Device wizard: each step's form goes to its StepN_v action; when the answer's result is true the
// next step (/Wizard/{step}) is loaded into #wizard, and the node ID (step 1), device ID (step 2)
// and observer name (step 3) that the answers give are put into the later steps' fields and into
// the cancel form.
(function () {
    var box = document.getElementById('wizard'), cancel = document.getElementById('wizardCancel'), step = -1, values = {};
    function load(n) {
        fetch('/Wizard/' + n, { credentials: 'same-origin' }).then(function (r) { return r.text(); }).then(function (html) {
            $(box).html(html);
            var form = box.querySelector('form[data-step]');
            step = form ? +form.getAttribute('data-step') : -1;
            if (form) Object.keys(values).forEach(function (k) { if (form.elements[k]) form.elements[k].value = values[k]; });
            cancel.action = '/Wizard/Cancel/' + step + '/' + (values.DeviceID || 0);
            cancel.elements.ObserverName.value = values.ObserverName || '';
        });
    }
    $(box).on('submit', 'form[data-step]', function (e) {
        e.preventDefault();
        var form = this;
        fetch(form.action, { method: 'POST', body: new FormData(form), credentials: 'same-origin' })
            .then(function (r) { return r.json(); })
            .then(function (a) {
                $(form).find('output').text((a.messages || []).join(' '));
                if (!a.result) return;
                if (step === 1) values.NodeID = a.id;
                if (step === 2) values.DeviceID = a.id;
                if (step === 3) values.ObserverName = a.observer;
                load(step);
            });
    });
    load(-1);
})();
