// Currency editing: the table of its rates with adding, editing and deleting a rate.
(function () {
    var currency = $('#CurrencyID').val(), selected = null;
    function load() {
        selected = null;
        $('#btnEdit-Edit, #btnDelete-Edit').prop('disabled', true);
        $.get('/CurrencyRates/GetCurrencyRatesTable', { id: currency }, function (html) { $('#ratesTable').html(html); });
    }
    function cell(tr, i) { return $.trim($(tr).children().eq(i).text()); }
    if ($.fn.datetimepicker) $('#datetimepicker').datetimepicker();
    load();
    $('#ratesTable').on('click', 'tbody tr', function () {
        $(this).addClass('selected').siblings().removeClass('selected');
        selected = this;
        $('#btnEdit-Edit, #btnDelete-Edit').prop('disabled', false);
    });
    $('#btnAdd-Edit, #btnEdit-Edit').on('click', function () {
        var edit = this.id === 'btnEdit-Edit' && selected;
        $('#addModalRateHeader').toggle(!edit);
        $('#editModalRateHeader').toggle(!!edit);
        $('#addCurrencyRateID').val(edit ? (parseInt(cell(selected, 0), 10) || 0) : 0);
        $('#datetimepickerValue').val('');
        $('#editRateModal').modal('show');
    });
    $('#btnAddEditRate').on('click', function () {
        var date = $('#datetimepickerValue').val();
        $.post('/CurrencyRates/AddRate', { ID: $('#addCurrencyRateID').val(), CurrencyID: currency, Rate: $('#addCurrencyRateValue').val(), RecDate: date === '' ? 'undefined' : date }, function () {
            $('#editRateModal').modal('hide');
            load();
        });
    });
    $('#btnDelete-Edit').on('click', function () {
        $('#deleteRateIdNum').val(parseInt(cell(selected, 0), 10) || 0);
        $('#confirmDeleteRate').modal('show');
    });
    $('#DeleteConfirmRate').on('click', function () {
        $.post('/CurrencyRates/DeleteRate', { id: $('#deleteRateIdNum').val() }, function () {
            $('#confirmDeleteRate').modal('hide');
            load();
        });
    });
})();
