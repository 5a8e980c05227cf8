// Fills every element that has a data-load attribute with the HTML that its URL returns.
document.querySelectorAll("[data-load]").forEach(function (el) {
    fetch(el.getAttribute("data-load"), { credentials: "same-origin" })
        .then(function (r) { return r.text(); })
        .then(function (html) { el.innerHTML = html; });
});
