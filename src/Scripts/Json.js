// Posts data to a JSON.ashx action (or another handler) and hands its reply to done.
function jsonPost(action, data, done, handler) {
    var req = new XMLHttpRequest();
    req.open('POST', (handler || 'JSON.ashx') + '?Action=' + action);
    req.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    // A handler that finds nothing may reply with an empty body.
    req.onload = function () { done(req.responseText ? JSON.parse(req.responseText) : null); };
    req.send('data=' + encodeURIComponent(JSON.stringify(data)));
}

// Shows a reply's table (Cols and Rows) in box.
function jsonTable(box, tbl) {
    box.innerHTML = '<table border="1"><tr>' + tbl.Cols.map(function (c) { return '<th>' + c + '</th>'; }).join('') + '</tr>' +
        tbl.Rows.map(function (row) { return '<tr>' + row.map(function (v) { return '<td>' + (v === null ? '' : String(v).replace(/</g, '&lt;')) + '</td>'; }).join('') + '</tr>'; }).join('') + '</table>';
}
