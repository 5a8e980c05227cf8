// Subscribers page: a row's Open link (a subscriber) or Restrictions link (a department) shows that
// page in #abonentEdit, the compiled page's place for it, instead of leaving the page; of the Open
// link's answer, the subscriber's page (#abonentPage).
$(document).off("click.abonent").on("click.abonent", "#abonentsTable a[href*='ID='], #abonentsTable a[href*='IsDepartment=']", function (e) {
    e.preventDefault();
    var box = $("#abonentEdit");
    fetch(this.href, { credentials: "same-origin" })
        .then(function (r) { return r.text(); })
        .then(function (html) { var page = $("<div>").html(html), part = page.find("#abonentPage"); box.empty().append(part.length ? part : page); reloadData(box[0]); });
});
