// Subscriber's issues: loads the list, opens, creates and archives issues.
(function () {
    var selected = 0;
    function load() {
        selected = 0;
        $('#btnOpen, #btnArchive').prop('disabled', true);
        $('#issuesTable').load('/PersonalArea/Service/Issues/Load', function () { $('#searchBox').css('opacity', 1); });
    }
    load();
    $('#issuesTable').on('click', 'tbody tr', function () {
        $(this).addClass('selected').siblings().removeClass('selected');
        selected = parseInt($(this).data('id') || $(this).children().first().text(), 10) || 0;
        $('#btnOpen, #btnArchive').prop('disabled', selected === 0);
    });
    $('#issuesTable').on('dblclick', 'tbody tr', function () { $('#btnOpen').click(); });
    $('#tbSearch').on('input', function () {
        var s = $(this).val().toLowerCase();
        $('#issuesTable tbody tr').each(function () { $(this).toggle($(this).text().toLowerCase().indexOf(s) >= 0); });
    });
    $('#btnAdd').on('click', function () { location.href = '/PersonalArea/Service/Issues/Create'; });
    $('#btnOpenArchive').on('click', function () { location.href = '/PersonalArea/Service/Issues/Archive'; });
    $('#btnOpen').on('click', function () { if (selected) location.href = '/PersonalArea/Service/Issues/Chat/' + selected; });
    $('#btnArchive').on('click', function () { $('#confirmArchiveModal').modal('show'); });
    $('#ConfrimMoveBtn').on('click', function () {
        $('#confirmArchiveModal').modal('hide');
        $.post('/PersonalArea/Service/Issues/Archive/' + selected, function (r) {
            if (r.success) load(); else $('#ErrorArchiveModal').modal('show');
        });
    });
})();
