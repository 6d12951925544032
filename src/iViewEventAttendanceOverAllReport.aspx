<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceOverallReport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadDatePicker ID="DateFrom" runat="server" />
<telerik:RadDatePicker ID="DateTo" runat="server" />
<asp:RadioButtonList ID="rblOutputFormat" runat="server" />
<asp:Button ID="btnGen" runat="server" />
<input type="hidden" id="RID" runat="server" />
<iframe id="rptframe" runat="server"></iframe>
</form>
</body>
</html>
