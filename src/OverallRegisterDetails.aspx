<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.OverallRegisterDetails" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="headjs" runat="server" />
<body>
<form id="OverallRegistrationDetailsForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:TextBox ID="txtDesc" runat="server" />
<asp:TextBox ID="MoreDetailsURL" runat="server" />
<asp:TextBox ID="StartDate" runat="server" />
<asp:TextBox ID="EndDate" runat="server" />
<asp:TextBox ID="RegOpenDate" runat="server" />
<asp:TextBox ID="RegCloseDate" runat="server" />
<asp:TextBox ID="txtMaxSize" runat="server" />
<asp:CheckBox ID="WaitList" runat="server" />
<telerik:RadComboBox ID="GroupRoleName" runat="server" />
<asp:TextBox ID="txtDuration" runat="server" />
<asp:CheckBox ID="Publicity" runat="server" />
<asp:TextBox ID="txtSignupURL" runat="server" />
</form>
</body>
</html>
