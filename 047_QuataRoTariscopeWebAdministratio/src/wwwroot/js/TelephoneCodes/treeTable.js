// Telephone codes as a tree: a country row loads its codes when it is first opened.
codesTreeTable('/TelephoneCodes/Childs/', '/TelephoneCodes/SetSort', function (r) { return r.r ? r.l : null; });
