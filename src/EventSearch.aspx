<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSearch" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="headjs" runat="server" />
<body>
<form id="EventSearchForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblevent" runat="server" />
<asp:Label ID="lbldatefrom" runat="server" />
<asp:TextBox ID="txtdatefrom" runat="server" />
<asp:Label ID="lbldateto" runat="server" />
<asp:TextBox ID="txtdateto" runat="server" />
</form>
</body>
</html>
