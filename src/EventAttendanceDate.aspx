<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceDate" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:Label ID="lblEventDate" runat="server" />
<asp:Label ID="lblEvent" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" />
<asp:Label ID="lblEventFrom" runat="server" />
<asp:RequiredFieldValidator ID="dtFrom_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" />
<asp:RequiredFieldValidator ID="dtTo_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<asp:Button ID="btnSave" runat="server" />
<asp:Button ID="btnCancel" runat="server" />
</form>
</body>
</html>
