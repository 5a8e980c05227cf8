// Observer's last CDR page: reads the file in portions from ReadCDR and appends the lines.
(function () {
    var name = $('#OBSName').val();
    function read(append) {
        $.post('/Observers/ReadCDR/' + encodeURIComponent(name), { Append: append }, function (r) {
            if (!r.status) return;
            var box = $('#LogContainer');
            if (!append) box.empty();
            r.lines.forEach(function (l) { box.append($('<div class="logLine"/>').text(l)); });
        });
    }
    read(false);
    setInterval(function () { read(true); }, 5000);
    $('#btnLogDownload').on('click', function () { location.href = '/Observers/DownloadCDR/' + encodeURIComponent(name); });
    $('#btnBack, #BackTo').on('click', function () { location.href = '/Observers'; });
    $('.go-top').on('click', function (e) { e.preventDefault(); window.scrollTo(0, 0); });
})();
