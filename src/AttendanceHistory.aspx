<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AttendanceHistory" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:Panel ID="pnSearch" runat="server" />
<telerik:RadTextBox ID="txtEventName" runat="server" />
<telerik:RadDatePicker ID="dteFrom" runat="server" />
<telerik:RadDatePicker ID="dteTo" runat="server" />
<icl:SingleClickButton ID="btnSearch" runat="server" />
<igw:RedirectLinkButton ID="rlbtnNewAttendance" runat="server" />
<telerik:RadGrid ID="dgAttendanceHistory" runat="server" />
</form>
</body>
</html>
