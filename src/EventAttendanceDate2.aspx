<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceDate2" %>
<!DOCTYPE html>
<html>
<head><title>Event date</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" /><br />
<asp:Label ID="lblEventDate" runat="server" Text="Change the event" /><br />
<asp:Label ID="lblEventFrom" runat="server" Text="From / To" />
<asp:RequiredFieldValidator ID="dtFrom_Val" runat="server" ControlToValidate="dtFrom" ErrorMessage="Event From date is required" Text="*" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" AutoPostBack="true" />
<asp:RequiredFieldValidator ID="dtTo_Val" runat="server" ControlToValidate="dtTo" ErrorMessage="Event To date is required" Text="*" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" /><br />
<asp:Button ID="btnSave" runat="server" Text="Save" />
<asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
</form>
</body>
</html>
