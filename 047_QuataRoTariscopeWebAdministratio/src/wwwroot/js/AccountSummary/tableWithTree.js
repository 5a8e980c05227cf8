// Account summary tree: a department's row opens to its sub-departments and its subscribers.
$('#tariscope-ab').on('click', '.expandButton', function (e) {
    e.stopPropagation();
    var row = $(this).closest('tr'), id = row.data('id');
    var opened = row.attr('data-opened') === 'true';
    row.attr('data-opened', !opened);
    $(this).find('i').toggleClass('fa-plus', opened).toggleClass('fa-minus', !opened);
    if (opened) {
        $('#tariscope-ab tr[data-parent=' + id + ']').each(function () { $(this).find('.expandButton i.fa-minus').click(); }).remove();
        return;
    }
    var margin = (parseInt(row.children().first().find('.expandButton').css('margin-left'), 10) || 0) + 15;
    $.post('/AccountSummary/GetAbonents/' + id, { Skip: 0, Load: 1000 }, function (r) {
        (r.data || []).slice().reverse().forEach(function (a) { row.after(accountSummaryRow(a, margin + 20).attr('data-parent', id)); });
        $.post('/AccountSummary/GetDepartments/' + id, function (d) {
            (d.data || []).slice().reverse().forEach(function (dep) {
                var tr = $('<tr data-isdepartment="true" data-opened="false"/>').attr('data-id', dep.ID).attr('data-parent', id);
                tr.append($('<th data-name="Name" class="Tree"/>').append(
                    $('<span class="expandButton"><i class="fa fa-plus"></i></span>').css('margin-left', margin + 'px'),
                    $('<span class="descSpan" style="margin-left: 5px;"/>').text(dep.Name)));
                row.after(tr);
            });
        });
    });
});
