// 3CX parser settings: the order and choice of CDR fields, the active-calls section and its
// connection test, and saving.
(function () {
    var selected = null;
    $('#MonitorActiveCalls').on('change', function () { $('#realtimeSettingsSection').toggle(this.checked); }).trigger('change');
    $('#tcxSwitchfieldsContainer').on('click', '.tcxField', function () {
        $('.tcxField').removeClass('selected');
        selected = $(this).addClass('selected');
    });
    $('#btnMoveTcxFieldTop').on('click', function () { if (selected && selected.prev('.tcxField').length) selected.insertBefore(selected.prev('.tcxField')); });
    $('#btnMoveTcxFieldDown').on('click', function () { if (selected && selected.next('.tcxField').length) selected.insertAfter(selected.next('.tcxField')); });
    $('#btnTestConnection').on('click', function () {
        $('#testConnectionsuccess, #testConnectionerror').attr('hidden', true);
        $.post('/Devices/3CX/Test3CXConnection', { BaseURL: $('#FQDN').val(), Port: $('#Port').val(), Login: $('#Username').val(), Password: $('#Password').val() }, function (r) {
            if (r.Success) $('#testConnectionsuccess').removeAttr('hidden');
            else { $('#tcxConnectionError').text(r.Message || ''); $('#testConnectionerror').removeAttr('hidden'); }
        });
    });
    $('#btnSuccess3CX').on('click', function () {
        var fields = $('#tcxSwitchfieldsContainer .tcxField input[type=checkbox]:checked').map(function () { return parseInt(this.value, 10); }).get();
        $('#tcxfieldsContainer').empty();
        SendConfiguration(this, $.extend(configurationModel(this), { Fields: fields }));
    });
    $('#btnExport3CX').on('click', function () {
        var id = $(this).closest('[data-device]').data('device');
        if (id) $.post('/Devices/3CX/Import/' + id);
    });
})();
