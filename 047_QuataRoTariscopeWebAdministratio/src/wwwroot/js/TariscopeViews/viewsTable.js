// Statistics views list: the section and group headers open and close their rows; a view opens
// by double click.
(function () {
    var table = $('#tariscope-views');
    function toggle(icon, rows) {
        var open = icon.hasClass('fa-plus-square');
        icon.toggleClass('fa-plus-square', !open).toggleClass('fa-minus-square', open);
        rows.each(function () { if (open) $(this).removeAttr('hidden'); else $(this).attr('hidden', 'hidden'); });
        if (!open) rows.find('.expandBtn.fa-minus-square').removeClass('fa-minus-square').addClass('fa-plus-square');
    }
    table.on('click', '.expandBtn', function () {
        var icon = $(this), id = icon.attr('id');
        if (id === 'UserExpand') toggle(icon, table.find('[data-eusername="' + icon.data('username') + '"]'));
        else if (id === 'GroupExpand') toggle(icon, table.find('tr[data-source=Your][data-egroup="' + icon.data('group') + '"]'));
        else toggle(icon, table.find('tr[data-source="' + id.replace('Expand', '') + '"]'));
    });
    table.on('click', 'tbody tr[data-source]', function () { table.find('tr').removeClass('selected'); $(this).addClass('selected'); });
    table.on('dblclick', 'tbody tr[data-source]', function () {
        var tr = $(this), cell = function (n) { return tr.find('td[data-name=' + n + ']').text(); };
        location.href = '/TariscopeViews/Open?' + $.param({ Name: cell('ID'), Type: cell('Type'), OwnerType: cell('OW'), OwnerName: cell('Owner'), Group: cell('GR') });
    });
})();
