<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.OverallRegisterDetails" %>
<!DOCTYPE html>
<html>
<head><title>Event registration set-up</title>
<asp:Literal ID="headjs" runat="server" />
</head>
<body>
<form id="OverallRegistrationDetailsForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<table>
<tr><td>Description</td><td><asp:TextBox ID="txtDesc" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Duration</td><td><asp:TextBox ID="txtDuration" runat="server" /></td></tr>
<tr><td>More details URL</td><td><asp:TextBox ID="MoreDetailsURL" runat="server" /></td></tr>
<tr><td>Start date</td><td><asp:TextBox ID="StartDate" runat="server" /></td></tr>
<tr><td>End date</td><td><asp:TextBox ID="EndDate" runat="server" /></td></tr>
<tr><td>Registration opens</td><td><asp:TextBox ID="RegOpenDate" runat="server" /></td></tr>
<tr><td>Registration closes</td><td><asp:TextBox ID="RegCloseDate" runat="server" /></td></tr>
<tr><td>Maximum size</td><td><asp:TextBox ID="txtMaxSize" runat="server" /></td></tr>
<tr><td>Event type</td><td><select id="EventType"></select></td></tr>
<tr><td>Financial center</td><td><select id="FinCenter"></select></td></tr>
<tr><td>Waiting list</td><td><asp:CheckBox ID="WaitList" runat="server" AutoPostBack="true" /> role <telerik:RadComboBox ID="GroupRoleName" runat="server" DataTextField="RoleName" DataValueField="RoleName" Enabled="false" /></td></tr>
<tr><td>Publicity</td><td><asp:CheckBox ID="Publicity" runat="server" /></td></tr>
<tr><td>Sign-up URL</td><td><asp:TextBox ID="txtSignupURL" runat="server" /></td></tr>
</table>
<button type="button" id="btnSave" onclick="saveDetails()">Save</button>
<script src="Scripts/Json.js"></script>
<script>
function el(id) { return document.getElementById(id); }
function fill(select, action) {
    jsonPost(action, {}, function (r) { (r.Data && r.Data.Tbl ? r.Data.Tbl.Rows : []).forEach(function (row) { select.add(new Option(row[row.length - 1], row[0])); }); });
}
fill(el('EventType'), 'EventType');
fill(el('FinCenter'), 'FinCenter');
function saveDetails() {
    var role = el('<%= GroupRoleName.ClientID %>');
    jsonPost('UpdateDetails', { EventGID: window.GID.EventGID, LongDesc: el('<%= txtDesc.ClientID %>').value, Duration: el('<%= txtDuration.ClientID %>').value,
        MoreDetailURL: el('<%= MoreDetailsURL.ClientID %>').value, CustomSignupURL: el('<%= txtSignupURL.ClientID %>').value, MaxSize: el('<%= txtMaxSize.ClientID %>').value,
        StartDate: el('<%= StartDate.ClientID %>').value, EndDate: el('<%= EndDate.ClientID %>').value, RegOpenDate: el('<%= RegOpenDate.ClientID %>').value,
        RegCloseDate: el('<%= RegCloseDate.ClientID %>').value, FinCenter: el('FinCenter').value, EventType: el('EventType').value,
        WaitingListRole: el('<%= WaitList.ClientID %>').checked && role ? role.value : '' }, function (r) { el('<%= lblError.ClientID %>').textContent = r.ResultMsg; });
}
</script>
</form>
</body>
</html>
