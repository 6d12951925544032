<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSignup1" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="headjs" runat="server" />
<body>
<form id="EventSignupForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblevent" runat="server" />
<asp:Label ID="lblshortdesc" runat="server" />
<asp:Label ID="lblusername" runat="server" />
<asp:TextBox ID="txtusername" runat="server" />
<asp:Label ID="lblpassword" runat="server" />
<asp:TextBox ID="txtpassword" runat="server" />
<asp:RequiredFieldValidator ID="rfvfirstname" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblfirstname" runat="server" />
<asp:TextBox ID="txtfirstname" runat="server" />
<asp:RequiredFieldValidator ID="rfvlastname" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lbllastname" runat="server" />
<asp:TextBox ID="txtlastname" runat="server" />
<asp:RequiredFieldValidator ID="rfvnric" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblnric" runat="server" />
<asp:TextBox ID="txtnric" runat="server" />
<asp:RequiredFieldValidator ID="rfvcontactno" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblcontactno" runat="server" />
<asp:TextBox ID="txtcontactno" runat="server" />
<asp:RequiredFieldValidator ID="rfvmobile" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblmobile" runat="server" />
<asp:TextBox ID="txtmobile" runat="server" />
<asp:RequiredFieldValidator ID="rfvemail" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblemailaddress" runat="server" />
<asp:TextBox ID="txtemailaddress" runat="server" />
<asp:Label ID="lblrolename" runat="server" />
<icl:iDropDownList ID="ddlrolename" runat="server" />
</form>
</body>
</html>
