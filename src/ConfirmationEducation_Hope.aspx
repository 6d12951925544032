<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ConfirmationEducation_Hope" %>
<!DOCTYPE html>
<html>
<asp:Label ID="MainTitle" runat="server" />
<body>
<form id="form1" runat="server">
<asp:Literal ID="lblregistrant" runat="server" />
<asp:Literal ID="lbleventtitle" runat="server" />
<asp:Label ID="lblsurname" runat="server" />
<asp:Label ID="lblgivenname" runat="server" />
<asp:Label ID="lblcategory" runat="server" />
<asp:Label ID="lblfees" runat="server" />
<asp:Label ID="lblregid" runat="server" />
<asp:Label ID="lbltotalfees" runat="server" />
<asp:Label ID="lbladminemail" runat="server" />
<asp:Label ID="lbladmincontact" runat="server" />
</form>
</body>
</html>
