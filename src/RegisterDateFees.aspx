<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegisterDateFees" %>
<!DOCTYPE html>
<html>
<body>
<form id="RegisterDateFeesForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:GridView ID="dgRegDateFees" runat="server" />
<asp:Button ID="btnRegister" runat="server" />
<asp:Label ID="lblErr" runat="server" />
</form>
</body>
</html>
