// Answering statistics widget settings: shows the ID field of the chosen object and the direction
// only when not all directions are counted.
(function () {
    var sections = ['#NodeSection', '#DeviceSection', '#DepartmentSection', '#SubscriberSection'];
    $('#StatisticFor').on('change', function () {
        var v = parseInt(this.value, 10) || 0;
        sections.forEach(function (s, i) { $(s).toggle(i === v); });
    }).trigger('change');
    $('#AllDirections').on('change', function () { $('#DirectionsSections').first().toggle(!this.checked); }).trigger('change');
})();
