// Free numbers section of the subscribers page: loads the table of unused numbers and searches it.
(function () {
    function load() {
        $.get('/Subscribers/LoadFreeDNsTable', { Search: $('#tbSearchFree').val() }, function (html) { $('#freeDNsTable').html(html); });
    }
    load();
    var timer;
    $('#tbSearchFree').on('input', function () { clearTimeout(timer); timer = setTimeout(load, 400); });
    $('#btnBackToAbonentFromFreeDNs').on('click', function () { location.reload(); });
})();
