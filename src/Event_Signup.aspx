<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSignup" %>
<!DOCTYPE html>
<html>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblQoutes" runat="server" />
<asp:Label ID="lblMsg" runat="server" />
<div id="fieldsetter" runat="server"></div>
<input type="hidden" id="hHaveChanged" runat="server" />
<asp:Label ID="lblfirstname" runat="server" />
<asp:Label ID="lbllastname" runat="server" />
<asp:TextBox ID="txtfirstname" runat="server" />
<asp:RequiredFieldValidator ID="rfvfirstname" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtlastname" runat="server" />
<asp:RequiredFieldValidator ID="rfvlastname" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblorganisation" runat="server" />
<asp:Label ID="lbldestination" runat="server" />
<asp:TextBox ID="txtorganisation" runat="server" />
<asp:RequiredFieldValidator ID="rfvorganisation" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtdestination" runat="server" />
<asp:RequiredFieldValidator ID="rfvdestination" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblcontactno" runat="server" />
<asp:Label ID="lblemailaddress" runat="server" />
<asp:TextBox ID="txtcontactno" runat="server" />
<asp:RequiredFieldValidator ID="rfvcontactno" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtemailaddress" runat="server" />
<asp:RequiredFieldValidator ID="rfvemail" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblpostalcode" runat="server" />
<asp:Label ID="lblbuildingname" runat="server" />
<asp:TextBox ID="txtpostalcode" runat="server" />
<asp:RequiredFieldValidator ID="rfvpostalcode" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtbuildingname" runat="server" />
<asp:RequiredFieldValidator ID="rfvbuildingname" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblunitno" runat="server" />
<asp:Label ID="lblblock" runat="server" />
<asp:TextBox ID="txtunitno" runat="server" />
<asp:RequiredFieldValidator ID="rfvunitno" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtblock" runat="server" />
<asp:RequiredFieldValidator ID="rfvblock" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblcountry" runat="server" />
<asp:Label ID="lblstreet" runat="server" />
<asp:TextBox ID="txtcountry" runat="server" />
<asp:RequiredFieldValidator ID="rfvcountry" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtstreet" runat="server" />
<asp:RequiredFieldValidator ID="rfvstreet" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblnoattendees" runat="server" />
<asp:TextBox ID="txtnoattendees" runat="server" />
<asp:Button ID="btnSave" runat="server" />
</form>
</body>
</html>
