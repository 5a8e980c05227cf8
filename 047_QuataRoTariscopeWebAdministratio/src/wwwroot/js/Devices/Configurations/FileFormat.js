// File format parser settings: the list of fields (add, edit, delete), a sample file cut into the
// fields, and the JSON that SendConfiguration saves.
(function () {
    var fields = $('#realFFFields [data-label=FFFields]').map(function () {
        var d = $(this);
        return { Name: d.attr('data-fieldname'), StartPos: +d.attr('data-start'), Length: +d.attr('data-lenght'), ParseFormat: d.attr('data-format'),
            DataType: +d.attr('data-type'), FieldMask: d.attr('data-validation'), Description: d.attr('data-description'),
            IsEnabled: d.attr('data-enabled') === 'True', IsOptional: d.attr('data-optional') === 'True', IsTrimSpaces: d.attr('data-trim') === 'True' };
    }).get();
    var selected = -1, editing = -1, sample = [];

    function render() {
        var body = $('#bodyFFfieldsSection').empty();
        fields.forEach(function (f, i) {
            body.append($('<tr/>').attr('data-index', i).toggleClass('selected', i === selected).append(
                $('<td data-name="Name"/>').text(f.Name), $('<td data-name="StartPos"/>').text(f.StartPos), $('<td data-name="Length"/>').text(f.Length),
                $('<td data-name="EndPos"/>').text(f.StartPos + f.Length), $('<td data-name="IsEnabled"/>').text(f.IsEnabled ? $('#lblYes').val() : $('#lblNo').val())));
        });
        $('#btnEdit-History, #btnDelete-History').prop('disabled', selected < 0);
        drawSample();
    }

    function drawSample() {
        var table = $('#exmapleTable').empty();
        sample.forEach(function (line) {
            var tr = $('<tr/>');
            fields.forEach(function (f) { if (f.IsEnabled) tr.append($('<td/>').text(line.substr(f.StartPos, f.Length))); });
            table.append(tr);
        });
    }

    function edit(index) {
        editing = index;
        var f = index < 0 ? { Name: '', StartPos: 0, Length: 1, ParseFormat: '', DataType: 0, FieldMask: '', Description: '', IsEnabled: true, IsOptional: false, IsTrimSpaces: false } : fields[index];
        $('#fffName').val(f.Name); $('#fffStart').val(f.StartPos); $('#fffLenght').val(f.Length); $('#fffFormat').val(f.ParseFormat);
        $('#fffTypes').val(f.DataType); $('#fffValid').val(f.FieldMask); $('#fffDescription').val(f.Description);
        $('#fffEnabled').prop('checked', f.IsEnabled); $('#fffOptional').prop('checked', f.IsOptional); $('#fffTrim').prop('checked', f.IsTrimSpaces);
        $('#emptyfffName, #existfffName').hide();
        $('#deleteFieldSection').hide();
        $('#addFieldSection').show();
    }

    $('#bodyFFfieldsSection').on('click', 'tr', function () { selected = +$(this).attr('data-index'); render(); });
    $('#btnAdd-History').on('click', function () { edit(-1); });
    $('#btnEdit-History').on('click', function () { if (selected >= 0) edit(selected); });
    $('#btnDelete-History').on('click', function () { $('#addFieldSection').hide(); $('#deleteFieldSection').show(); });
    $('#btnCloseAddField').on('click', function () { $('#addFieldSection').hide(); });
    $('#btnCloseDeleteField').on('click', function () { $('#deleteFieldSection').hide(); });
    $('#btnConfirmDeleteField').on('click', function () {
        fields.splice(selected, 1);
        selected = -1;
        $('#deleteFieldSection').hide();
        render();
    });
    $('#btnConfirmAddField').on('click', function () {
        var name = $.trim($('#fffName').val());
        $('#emptyfffName').toggle(name === '');
        var exists = fields.some(function (f, i) { return i !== editing && f.Name === name; });
        $('#existfffName').toggle(exists);
        if (name === '' || exists) return;
        var f = { Name: name, StartPos: +$('#fffStart').val() || 0, Length: +$('#fffLenght').val() || 0, ParseFormat: $('#fffFormat').val(),
            DataType: +$('#fffTypes').val() || 0, FieldMask: $('#fffValid').val(), Description: $('#fffDescription').val(),
            IsEnabled: $('#fffEnabled').prop('checked'), IsOptional: $('#fffOptional').prop('checked'), IsTrimSpaces: $('#fffTrim').prop('checked') };
        if (editing < 0) fields.push(f); else fields[editing] = f;
        $('#addFieldSection').hide();
        render();
    });
    $('#fsHideFields').on('click', function () { $('#fieldsTableSection').hide(); $(this).hide(); $('#fsShowFields').show(); });
    $('#fsShowFields').on('click', function () { $('#fieldsTableSection').show(); $(this).hide(); $('#fsHideFields').show(); });
    $('#fsHideFile').on('click', function () { $('#examleTablesection').hide(); });
    $('#fsHShowFile, #fsRefreshSample').on('click', function () { $('#examleTablesection').show(); drawSample(); });
    $('#fsUploadTestFile').on('click', function () { $('#FileInput').click(); });
    $('#FileInput').on('change', function () {
        if (!this.files.length) return;
        var reader = new FileReader();
        reader.onload = function () { sample = reader.result.split(/\r?\n/).slice(0, 100); $('#examleTablesection').show(); drawSample(); };
        reader.readAsText(this.files[0]);
    });

    window.FileFormatCustomJson = function () {
        var model = configurationModel($('#fieldsTableSection'));
        model.Fields = fields;
        return model;
    };
    render();
})();
