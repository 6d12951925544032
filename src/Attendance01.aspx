<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.Attendance01" %>
<!DOCTYPE html>
<html>
<head><title>Attendance</title>
<asp:Literal ID="headjs" runat="server" />
<script src="Scripts/Json.js"></script>
<script type="text/javascript">
// The attendance sheet: LoadAtt gives the role groups with their people and attendance items;
// each person's Att holds one character per item, 'P' present or '0' absent; SaveAtt sends it back.
var Sheet;
function esc(s) { return String(s === null || s === undefined ? '' : s).replace(/&/g, '&amp;').replace(/</g, '&lt;'); }
function loadAtt(date) {
    var d = { AttContactID: Att.AttContactID, GroupID: Att.GroupID, RefAttContactID: parseInt(document.getElementById('AT').value || Att.RefAttContactID) };
    if (!d.RefAttContactID) return;
    if (date) d.AttDate = date;
    jsonPost('LoadAtt', d, function (r) { if (r.ResultCode != 0) { alert(r.ResultMsg); return; } Sheet = r.Data; showSheet(); });
}
function showSheet() {
    document.getElementById('AttDate').innerHTML = Sheet.DateSelOpt.map(function (o) { return '<option' + (o.indexOf(Sheet.AttDate) == 0 ? ' selected' : '') + '>' + o + '</option>'; }).join('');
    var h = '';
    Sheet.RoleGroup.forEach(function (g, gi) {
        h += '<table border="1"><tr><th>Name</th><th>Role</th>' + g.AttItems.map(function (i) { return '<th>' + esc(i.Name) + '</th>'; }).join('') + '</tr>';
        g.Persons.forEach(function (p, pi) {
            h += '<tr><td>' + esc(p.Name) + '</td><td>' + esc(p.Role) + '</td>' + g.AttItems.map(function (i, ii) {
                return '<td><input type="checkbox" onclick="mark(' + gi + ',' + pi + ',' + ii + ',this.checked)"' + ((p.Att || '').charAt(ii) == 'P' ? ' checked' : '') + (Sheet.IsLocked ? ' disabled' : '') + '></td>';
            }).join('') + '</tr>';
        });
        h += '</table>';
    });
    document.getElementById('sheet').innerHTML = h;
    document.getElementById('save').disabled = Sheet.IsLocked;
}
function mark(gi, pi, ii, on) {
    var g = Sheet.RoleGroup[gi], p = g.Persons[pi], a = p.Att || '';
    while (a.length < g.AttItems.length) a += '0';
    p.Att = a.substr(0, ii) + (on ? 'P' : '0') + a.substr(ii + 1);
}
function addVisitor() {
    var name = document.getElementById('vName').value;
    if (!name || !Sheet) return;
    var g = Sheet.RoleGroup.filter(function (g) { return g.Roles.indexOf('1st Time Visitor') >= 0; })[0] || Sheet.RoleGroup[Sheet.RoleGroup.length - 1];
    g.Persons.push({ Role: '1st Time Visitor', RID: 0, PID: 0, Name: name, Surname: '', GivenName: name, Att: '' });
    showSheet();
}
function saveAtt() {
    Sheet.AttDate = document.getElementById('AttDate').value;
    jsonPost('SaveAtt', Sheet, function (r) { alert(r.ResultMsg); if (r.ResultCode == 0) Att.AttContactID = Sheet.AttContactID = parseInt(r.Data); });
}
window.addEventListener('load', function () { if (Att.AttContactID > 0 || document.getElementById('AT').value) loadAtt(); });
</script>
</head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="PersonID" runat="server" />
Group <input type="text" id="GroupName" runat="server" readonly="readonly" />
Attendance <select id="AT" runat="server" onchange="Att.AttContactID = 0; loadAtt();"></select>
Date <select id="AttDate" runat="server" onchange="Att.AttContactID = 0; loadAtt(this.value);"></select>
<div id="sheet"></div>
New visitor <input type="text" id="vName" /> <button type="button" onclick="addVisitor()">Add</button>
<button type="button" id="save" onclick="saveAtt()">Save</button>
</form>
</body>
</html>
