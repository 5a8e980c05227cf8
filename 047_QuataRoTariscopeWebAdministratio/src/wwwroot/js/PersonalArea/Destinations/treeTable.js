// The subscriber's destination codes as a tree: a country row loads its codes when it is first opened.
codesTreeTable('/PersonalArea/Service/Destinations/Childs/', '/PersonalArea/Service/Destinations/SetSort', function (r) { return r.success ? r.rows : null; });
