// Account summary search result: the found subscribers as plain rows, loaded in portions.
(function () {
    var search = $('#SearchParam').val(), count = parseInt($('#Count').val(), 10) || 0, loaded = 0;
    function more() {
        if (loaded >= count && loaded > 0) return;
        $.post('/AccountSummary/GetAbonentsSearch/', { Search: search, Skip: loaded, Load: 100 }, function (r) {
            (r.data || []).forEach(function (a) { $('#tariscope-ab tbody').append(accountSummaryRow(a, 0)); });
            loaded += (r.data || []).length;
            if ((r.data || []).length > 0 && loaded < count) more();
        });
    }
    more();
})();
