// Shared by the account summary tables: builds subscriber rows in the order of the table's columns
// and opens the summary of the selected one.
function accountSummaryColumns() {
    return $('#tariscope-ab thead th').map(function () { return { name: $(this).data('name'), hidden: this.hasAttribute('hidden') }; }).get();
}

function accountSummaryRow(item, margin) {
    var tr = $('<tr/>').attr('data-id', item.ID).attr('data-isdepartment', 'false');
    accountSummaryColumns().forEach(function (c, i) {
        var v = item[c.name];
        var td = $('<td/>').attr('data-name', c.name).text(v === null || v === undefined ? '' : v);
        if (i === 0) td.css('padding-left', (margin || 0) + 'px');
        if (c.hidden) td.attr('hidden', 'hidden');
        tr.append(td);
    });
    return tr;
}

$(document).on('click', '#tariscope-ab tbody tr', function () {
    $('#tariscope-ab tbody tr').removeClass('selected');
    $(this).addClass('selected');
});

$(document).on('dblclick', '#tariscope-ab tbody tr[data-isdepartment=false]', function () {
    $.get('/AccountSummary/GetSummary/' + $(this).data('id'), function (html) {
        $('#tariscope-ab').closest('.table-responsive').parent().html(html);
    });
});
