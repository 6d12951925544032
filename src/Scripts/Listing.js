// The registration and participant lists of the listing pages: the rows of a JSON.ashx listing
// action for the page's event (?GroupID=), with the payment, cancel and edit actions the page offers.
function listingShow(box) {
    var egid = new URLSearchParams(location.search).get('GroupID') || '';
    var data = { EGID: egid, Status: '', PayStats: '' };
    var search = document.getElementById('listSearch');
    if (search && search.value) data.SearchTxt = search.value;
    jsonPost(box.getAttribute('data-action'), data, function (reply) {
        var tbl = reply.Data && reply.Data.Tbl;
        if (reply.ResultCode !== 0 || !tbl) { box.textContent = reply.ResultMsg; return; }
        var actions = (box.getAttribute('data-row-actions') || '').split(',').filter(Boolean);
        var html = '<table border="1"><tr>' + tbl.Cols.map(function (c) { return '<th>' + c + '</th>'; }).join('') + '<th></th></tr>';
        tbl.Rows.forEach(function (row, i) {
            html += '<tr>' + row.map(function (v) { return '<td>' + (v === null ? '' : String(v).replace(/</g, '&lt;')) + '</td>'; }).join('') +
                '<td>' + actions.map(function (a) { return '<button type="button" data-row="' + i + '" data-do="' + a + '">' + a + '</button>'; }).join(' ') + '</td></tr>';
        });
        box.innerHTML = html + '</table>';
        box.querySelectorAll('button').forEach(function (b) {
            b.onclick = function () { listingAct(box, b.getAttribute('data-do'), tbl, tbl.Rows[b.getAttribute('data-row')]); };
        });
    });
}

function listingAct(box, act, tbl, row) {
    var col = function (name) { return row[tbl.Cols.indexOf(name)]; };
    var after = function (reply) { alert(reply.ResultMsg || 'Done'); listingShow(box); };
    if (act === 'Pay') {
        var amount = prompt('Amount received for invoice ' + col('InvoiceRecID'), col('BalanceDue'));
        if (amount) jsonPost('UpdateRegPayment', { InvoiceRecID: col('InvoiceRecID'), Amount: amount, PayType: 'Cash', Title: 'Registration ' + col('RegID'), Bank: '', ChequeNo: '', ReceiptNo: '' }, after);
    } else if (act === 'Cancel') {
        var reason = prompt('Reason for cancelling registration ' + col('RegID'));
        if (reason) jsonPost('CancelRegistration', { InvoiceID: col('InvoiceRecID'), Reason: reason }, after);
    } else if (act === 'Edit') {
        // The prompts start from the participant's current name. UpdateParticipant changes only
        // the fields it is sent.
        jsonPost('GetDetailByID', { RID: col('RegID') }, function (reply) {
            var d = reply.Data.Tbl, p = d.Rows.filter(function (r) { return r[d.Cols.indexOf('RegIndex')] == col('RegIndex'); })[0];
            var cur = function (name) { var v = p[d.Cols.indexOf(name)]; return v === null ? '' : String(v); };
            var given = prompt('Given name', cur('FirstName')), family = prompt('Family name', cur('LastName'));
            if (given === null || family === null) return;
            jsonPost('UpdateParticipant', { RegID: col('RegID'), RegIndex: col('RegIndex'),
                EditData: [{ FieldName: 'GivenName', FieldVal: given }, { FieldName: 'FamilyName', FieldVal: family }] }, after);
        });
    }
}

document.querySelectorAll('[data-action]').forEach(listingShow);
