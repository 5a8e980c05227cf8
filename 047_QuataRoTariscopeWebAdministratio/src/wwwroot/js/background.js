// Background task bell (BackgroundNotificator): polls the server's task list and fills the menu.
(function () {
    function refresh() {
        $.post('/BackgroundTasks', function (r) {
            var tasks = r.Item2 || [];
            var list = $('#BackgroundNotificatorTasksContent').empty();
            tasks.forEach(function (t) {
                var li = $('<li/>').append($('<a/>').attr('href', t.Link || '#')
                    .append($('<i/>').addClass(t.Icon).css('color', t.Color), ' ', $('<span/>').text(t.Title), ' ', $('<small/>').text(t.Time)));
                if (t.IsCancelButton && t.PostCancel) {
                    li.append($('<button type="button" class="btn btn-xs btn-default">&times;</button>').on('click', function () { $.post(t.PostCancel, refresh); }));
                }
                list.append(li);
            });
            var running = tasks.filter(function (t) { return !t.Completed; }).length;
            $('#BackgroundNotificatorTasksCounter').text(running).toggle(running > 0);
            $('#BackgroundNotificatorTasks').toggle(tasks.length > 0);
        });
    }
    refresh();
    setInterval(refresh, 10000);
})();
