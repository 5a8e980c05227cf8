// Smart grouping page: loads the groups, opens the wizard, clears and renames groups.
(function () {
    var renameId = 0;
    function load() {
        $('#GroupsBody').load('/AI/Groups/Table');
    }
    load();
    $('#btnSettings').on('click', function () { location.href = '/AI/Groups/Settigns'; });
    $('#btnClear').on('click', function () { $('#ClearGroupsModal').modal('show'); });
    $('#ClearGroupingBtn').on('click', function () { $.post('/AI/Groups/ClearGrouping', load); });
    $('#GroupsBody').on('dblclick', 'tbody tr', function () {
        renameId = parseInt($(this).children().first().text(), 10) || 0;
        $('#renameGroupInput').val('');
        $('#renameGroup').modal('show');
    });
    $('#renameGroupBtn').on('click', function () {
        $.post('/AI/Groups/RenameGroup/' + renameId, { Name: $('#renameGroupInput').val() }, function () {
            $('#renameGroup').modal('hide');
            load();
        });
    });
})();
