<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSearch" %>
<!DOCTYPE html>
<html>
<head><title>Courses</title>
<asp:Literal ID="headjs" runat="server" />
</head>
<body>
<form id="EventSearchForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<h1><asp:Label ID="lblevent" runat="server" Text="Courses" /></h1>
<asp:Label ID="lbldatefrom" runat="server" Text="From" /> <asp:TextBox ID="txtdatefrom" runat="server" />
<asp:Label ID="lbldateto" runat="server" Text="To" /> <asp:TextBox ID="txtdateto" runat="server" />
<button type="button" onclick="search()">Search</button>
<div id="courses"></div>
<script src="Scripts/Json.js"></script>
<script>
function search() {
    jsonPost('GetAvailCourses', { DateFrom: document.getElementById('<%= txtdatefrom.ClientID %>').value, DateTo: document.getElementById('<%= txtdateto.ClientID %>').value }, function (r) {
        var box = document.getElementById('courses');
        if (r.ResultCode === 0) jsonTable(box, r.Data.Tbl); else box.textContent = 'No courses in these dates.';
    });
}
search();
</script>
</form>
</body>
</html>
