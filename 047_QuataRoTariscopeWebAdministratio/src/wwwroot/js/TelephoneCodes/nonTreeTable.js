// Telephone codes as a flat list: long lists are drawn in clusters, rows are selected by click,
// and a column header sets the sort.
(function () {
    var table = $('#tariscope-tlphc');
    if (window.Clusterize) {
        new Clusterize({ scrollId: 'scrollArea', contentId: 'contentArea' });
    }
    table.on('click', 'tbody tr', function (e) {
        if (!e.ctrlKey) table.find('tr').removeClass('selected');
        $(this).toggleClass('selected');
    });
    table.on('click', 'th[data-thname]', function () { $.post('/TelephoneCodes/SetSort', { colName: $(this).data('thname') }, function () { location.reload(); }); });
})();
