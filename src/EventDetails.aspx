<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventDetails" %>
<!DOCTYPE html>
<html>
<body>
<form id="EventDetailsForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lbltevent" runat="server" />
<asp:Label ID="lblevent" runat="server" />
<asp:Label ID="lbltdesc" runat="server" />
<asp:Label ID="lbldesc" runat="server" />
<asp:Label ID="lbltdetailurl" runat="server" />
<asp:Label ID="lbldetailurl" runat="server" />
<asp:Label ID="lbltregclosing" runat="server" />
<asp:Label ID="lblregclosing" runat="server" />
<asp:Button ID="btnsignup" runat="server" />
</form>
</body>
</html>
