<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceAd_hoc" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:DropDownList ID="ddlViewType" runat="server" />
<asp:DropDownList ID="ddlStatType" runat="server" />
<asp:DropDownList ID="ddlGroup" runat="server" />
<asp:DropDownList ID="ddlyear" runat="server" />
<asp:DropDownList ID="ddlFromDate" runat="server" />
<asp:DropDownList ID="ddlToDate" runat="server" />
<asp:DropDownList ID="ddlLifeGroup" runat="server" />
<asp:Button ID="btnAdd" runat="server" />
<asp:Button ID="btnGen" runat="server" />
<asp:CheckBox ID="ddlMB" runat="server" />
<asp:CheckBox ID="ddlSHP" runat="server" />
<asp:CheckBox ID="ddlSHPpct" runat="server" />
<asp:CheckBox ID="ddlCV" runat="server" />
<asp:CheckBox ID="ddlFU" runat="server" />
<asp:CheckBox ID="ddlWSMB" runat="server" />
<asp:CheckBox ID="ddlWSFVI" runat="server" />
<asp:CheckBox ID="ddlWSVI" runat="server" />
<asp:CheckBox ID="ddlWSVC" runat="server" />
<asp:CheckBox ID="ddlWSTot" runat="server" />
<asp:CheckBox ID="ddlLGMB" runat="server" />
<asp:CheckBox ID="ddlLGFVI" runat="server" />
<asp:CheckBox ID="ddlLGVI" runat="server" />
<asp:CheckBox ID="ddlLGVC" runat="server" />
<asp:CheckBox ID="ddlLGTot" runat="server" />
<input type="hidden" id="RID" runat="server" />
<iframe id="rptframe" runat="server"></iframe>
</form>
</body>
</html>
