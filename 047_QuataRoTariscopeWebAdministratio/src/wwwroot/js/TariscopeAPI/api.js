// API method description pages: the back link returns to the list of methods.
$('.backlink').on('click', function () { history.back(); });
