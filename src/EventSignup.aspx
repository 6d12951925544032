<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSignup1" %>
<!DOCTYPE html>
<html>
<head><title>Course sign-up</title>
<asp:Literal ID="headjs" runat="server" />
</head>
<body>
<form id="EventSignupForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<h1><asp:Label ID="lblevent" runat="server" Text="Course sign-up" /></h1>
<asp:Label ID="lblshortdesc" runat="server" />
<table>
<tr><td><asp:Label ID="lblusername" runat="server" Text="User name (e-mail)" /></td><td><asp:TextBox ID="txtusername" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblpassword" runat="server" Text="Password" /></td><td><asp:TextBox ID="txtpassword" runat="server" TextMode="Password" /></td></tr>
<tr><td><asp:Label ID="lblfirstname" runat="server" Text="First name" /></td><td><asp:TextBox ID="txtfirstname" runat="server" /><asp:RequiredFieldValidator ID="rfvfirstname" runat="server" ControlToValidate="txtfirstname" ErrorMessage="First name is required" /></td></tr>
<tr><td><asp:Label ID="lbllastname" runat="server" Text="Last name" /></td><td><asp:TextBox ID="txtlastname" runat="server" /><asp:RequiredFieldValidator ID="rfvlastname" runat="server" ControlToValidate="txtlastname" ErrorMessage="Last name is required" /></td></tr>
<tr><td><asp:Label ID="lblnric" runat="server" Text="NRIC/FIN" /></td><td><asp:TextBox ID="txtnric" runat="server" /><asp:RequiredFieldValidator ID="rfvnric" runat="server" ControlToValidate="txtnric" ErrorMessage="NRIC/FIN is required" /></td></tr>
<tr><td><asp:Label ID="lblcontactno" runat="server" Text="Contact number" /></td><td><asp:TextBox ID="txtcontactno" runat="server" /><asp:RequiredFieldValidator ID="rfvcontactno" runat="server" ControlToValidate="txtcontactno" ErrorMessage="Contact number is required" /></td></tr>
<tr><td><asp:Label ID="lblmobile" runat="server" Text="Mobile" /></td><td><asp:TextBox ID="txtmobile" runat="server" /><asp:RequiredFieldValidator ID="rfvmobile" runat="server" ControlToValidate="txtmobile" ErrorMessage="Mobile is required" /></td></tr>
<tr><td><asp:Label ID="lblemailaddress" runat="server" Text="E-mail" /></td><td><asp:TextBox ID="txtemailaddress" runat="server" /><asp:RequiredFieldValidator ID="rfvemail" runat="server" ControlToValidate="txtemailaddress" ErrorMessage="E-mail is required" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="txtemailaddress" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="E-mail is not valid" /></td></tr>
<tr><td><asp:Label ID="lblrolename" runat="server" Text="Sign up as" /></td><td><icl:iDropDownList ID="ddlrolename" runat="server" /></td></tr>
</table>
<button type="button" onclick="signUp()">Sign up</button>
<p id="result"></p>
<script src="Scripts/Json.js"></script>
<script>
function val(id) { return document.getElementById(id).value; }
// The user's details first fill the form, then the registration is sent.
function signUp() {
    jsonPost('EvtLoginInfo', { Username: val('<%= txtusername.ClientID %>') }, function () {
        jsonPost('CourseRegister', { GroupID: window.GID.GroupID, UserName: val('<%= txtusername.ClientID %>'), FirstName: val('<%= txtfirstname.ClientID %>'),
            LastName: val('<%= txtlastname.ClientID %>'), EmailAddress: val('<%= txtemailaddress.ClientID %>'), ContactNumber: val('<%= txtcontactno.ClientID %>'),
            Mobile: val('<%= txtmobile.ClientID %>'), EntityKey: val('<%= txtnric.ClientID %>'), RoleName: val('<%= ddlrolename.ClientID %>') },
            function (r) { document.getElementById('result').textContent = r.ResultMsg; });
    });
}
</script>
</form>
</body>
</html>
