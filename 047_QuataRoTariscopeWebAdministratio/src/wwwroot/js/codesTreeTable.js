// A table of codes (#tariscope-tlphc) as a tree: a country row loads its codes from childsUrl + its ID when it is
// first opened (children(answer) gives them, or null for none), and a column header sorts through sortUrl. The
// telephone codes and the subscriber's destinations use it.
function codesTreeTable(childsUrl, sortUrl, children) {
    var table = $('#tariscope-tlphc'), provider = table.closest('[data-provider]').data('provider') || 0;
    function row(c, parent) {
        var tr = $('<tr/>').attr('data-id', c.ID).addClass('treegrid-' + c.ID + ' treegrid-parent-' + parent);
        tr.append($('<td data-name="Name"/>').text(c.Name), $('<td data-name="Code"/>').text(c.Code));
        if (provider > 0) {
            tr.append($('<td data-name="Tariff"/>').text(c.RateName || ''), $('<td data-name="Category"/>').text(c.CategoryName || ''), $('<td data-name="CallType"/>').text(c.CallType), $('<td data-name="ID" hidden/>').text(c.ID));
        } else {
            tr.append($('<td data-name="FromDate"/>').text((c.FromDate || '').substring(0, 10)), $('<td data-name="ToDate"/>').text((c.ToDate || '').substring(0, 10)), $('<td data-name="ID"/>').text(c.ID));
        }
        return tr;
    }
    table.treegrid({ initialState: 'collapsed', expanderExpandedClass: 'glyphicon glyphicon-minus', expanderCollapsedClass: 'glyphicon glyphicon-plus',
        onExpand: function () {
            var tr = $(this), id = tr.data('id');
            if (tr.attr('loaded') !== 'false') return;
            tr.attr('loaded', 'true');
            $.post(childsUrl + id, { ProviderID: provider }, function (r) {
                var placeholder = table.find('tr.treegrid-parent-' + id + '[data-id=0]');
                var list = children(r);
                if (!list) { placeholder.find('td').text($('#emptyLabel').val()); return; }
                var rows = list.map(function (c) { return row(c, id); });
                placeholder.replaceWith(rows);
                table.treegrid({ initialState: 'expanded', expanderExpandedClass: 'glyphicon glyphicon-minus', expanderCollapsedClass: 'glyphicon glyphicon-plus' });
            });
        }
    });
    table.on('click', 'tbody tr', function () { table.find('tr').removeClass('selected'); $(this).addClass('selected'); });
    table.on('click', 'th[data-thname]', function () { $.post(sortUrl, { colName: $(this).data('thname') }, function () { location.reload(); }); });
}
