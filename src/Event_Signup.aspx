<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventSignup" %>
<!DOCTYPE html>
<html>
<head><title>Event sign-up</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblQoutes" runat="server" />
<asp:Label ID="lblMsg" runat="server" />
<div id="fieldsetter" runat="server">
<input type="hidden" id="hHaveChanged" runat="server" />
<asp:Label ID="lblfirstname" runat="server" Visible="false" /><asp:Label ID="lbllastname" runat="server" Visible="false" /><asp:Label ID="lblorganisation" runat="server" Visible="false" />
<asp:Label ID="lbldestination" runat="server" Visible="false" /><asp:Label ID="lblcontactno" runat="server" Visible="false" /><asp:Label ID="lblemailaddress" runat="server" Visible="false" />
<asp:Label ID="lblpostalcode" runat="server" Visible="false" /><asp:Label ID="lblbuildingname" runat="server" Visible="false" /><asp:Label ID="lblunitno" runat="server" Visible="false" />
<asp:Label ID="lblblock" runat="server" Visible="false" /><asp:Label ID="lblcountry" runat="server" Visible="false" /><asp:Label ID="lblstreet" runat="server" Visible="false" />
<asp:Label ID="lblnoattendees" runat="server" Visible="false" />
<table>
<tr><td>First name</td><td><asp:TextBox ID="txtfirstname" runat="server" PG="" PGField="FirstName" /><asp:RequiredFieldValidator ID="rfvfirstname" runat="server" ControlToValidate="txtfirstname" ErrorMessage="First name is required" Display="Dynamic" /></td></tr>
<tr><td>Last name</td><td><asp:TextBox ID="txtlastname" runat="server" PG="" PGField="LastName" /><asp:RequiredFieldValidator ID="rfvlastname" runat="server" ControlToValidate="txtlastname" ErrorMessage="Last name is required" Display="Dynamic" /></td></tr>
<tr><td>Organisation</td><td><asp:TextBox ID="txtorganisation" runat="server" PG="" PGField="Organisation" /><asp:RequiredFieldValidator ID="rfvorganisation" runat="server" ControlToValidate="txtorganisation" ErrorMessage="Organisation is required" Display="Dynamic" /></td></tr>
<tr><td>Designation</td><td><asp:TextBox ID="txtdestination" runat="server" PG="" PGField="Designation" /><asp:RequiredFieldValidator ID="rfvdestination" runat="server" ControlToValidate="txtdestination" ErrorMessage="Designation is required" Display="Dynamic" /></td></tr>
<tr><td>Contact number</td><td><asp:TextBox ID="txtcontactno" runat="server" PG="" PGField="Tel" /><asp:RequiredFieldValidator ID="rfvcontactno" runat="server" ControlToValidate="txtcontactno" ErrorMessage="Contact number is required" Display="Dynamic" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox ID="txtemailaddress" runat="server" PG="" PGField="Email" /><asp:RequiredFieldValidator ID="rfvemail" runat="server" ControlToValidate="txtemailaddress" ErrorMessage="E-mail is required" Display="Dynamic" /><asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="txtemailaddress" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="E-mail is not valid" Display="Dynamic" /></td></tr>
<tr><td>Postal code</td><td><asp:TextBox ID="txtpostalcode" runat="server" PG="" PGField="PostalCode" AutoPostBack="true" /><asp:RequiredFieldValidator ID="rfvpostalcode" runat="server" ControlToValidate="txtpostalcode" ErrorMessage="Postal code is required" Display="Dynamic" /></td></tr>
<tr><td>Building</td><td><asp:TextBox ID="txtbuildingname" runat="server" PG="" PGField="BuildingName" /><asp:RequiredFieldValidator ID="rfvbuildingname" runat="server" ControlToValidate="txtbuildingname" ErrorMessage="Building is required" Display="Dynamic" /></td></tr>
<tr><td>Unit</td><td><asp:TextBox ID="txtunitno" runat="server" PG="" PGField="UnitNo" /><asp:RequiredFieldValidator ID="rfvunitno" runat="server" ControlToValidate="txtunitno" ErrorMessage="Unit is required" Display="Dynamic" /></td></tr>
<tr><td>Block</td><td><asp:TextBox ID="txtblock" runat="server" PG="" PGField="Block" /><asp:RequiredFieldValidator ID="rfvblock" runat="server" ControlToValidate="txtblock" ErrorMessage="Block is required" Display="Dynamic" /></td></tr>
<tr><td>Country</td><td><asp:TextBox ID="txtcountry" runat="server" PG="" PGField="Country" /><asp:RequiredFieldValidator ID="rfvcountry" runat="server" ControlToValidate="txtcountry" ErrorMessage="Country is required" Display="Dynamic" /></td></tr>
<tr><td>Street</td><td><asp:TextBox ID="txtstreet" runat="server" PG="" PGField="Street" /><asp:RequiredFieldValidator ID="rfvstreet" runat="server" ControlToValidate="txtstreet" ErrorMessage="Street is required" Display="Dynamic" /></td></tr>
<tr><td>Number of attendees</td><td><asp:TextBox ID="txtnoattendees" runat="server" PG="" PGField="NoOfAttendees" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" Text="Sign up" />
</div>
</form>
</body>
</html>
