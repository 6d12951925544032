<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceKPI" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:DropDownList ID="ddlreporttype" runat="server" />
<asp:DropDownList ID="ddlyearly" runat="server" />
<telerik:RadDatePicker ID="DateFrom" runat="server" />
<asp:DropDownList ID="ddlweekly" runat="server" />
<asp:DropDownList ID="ddlmonthly" runat="server" />
<asp:DropDownList ID="ddlquarterly" runat="server" />
<asp:RadioButtonList ID="rblOutputFormat" runat="server" />
<asp:Button ID="btnGen" runat="server" />
<input type="hidden" id="RID" runat="server" />
<iframe id="rptframe" runat="server"></iframe>
</form>
</body>
</html>
