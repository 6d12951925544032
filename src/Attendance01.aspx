<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.Attendance01" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="headjs" runat="server" />
<input type="text" id="GroupName" runat="server" />
<select id="AT" runat="server"></select>
<select id="AttDate" runat="server"></select>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="PersonID" runat="server" />
</form>
</body>
</html>
