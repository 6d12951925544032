<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceAd_hoc" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
View <asp:DropDownList ID="ddlViewType" runat="server" AutoPostBack="true"><asp:ListItem>Group</asp:ListItem><asp:ListItem>Stat Type</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="ddlStatType" runat="server" DataTextField="StatType" DataValueField="StatType" Visible="false" />
Group <asp:DropDownList ID="ddlGroup" runat="server" DataTextField="GroupName" DataValueField="GroupID" />
Year <asp:DropDownList ID="ddlyear" runat="server" AutoPostBack="true" />
From <asp:DropDownList ID="ddlFromDate" runat="server" />
To <asp:DropDownList ID="ddlToDate" runat="server" />
<asp:DropDownList ID="ddlLifeGroup" runat="server" DataTextField="GroupName" DataValueField="GroupID" Visible="false" />
<asp:Button ID="btnAdd" runat="server" Text="Add" Visible="false" />
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<asp:CheckBox ID="ddlMB" runat="server" Text="MB" />
<asp:CheckBox ID="ddlSHP" runat="server" Text="SHP" />
<asp:CheckBox ID="ddlSHPpct" runat="server" Text="SHPpct" />
<asp:CheckBox ID="ddlCV" runat="server" Text="CV" />
<asp:CheckBox ID="ddlFU" runat="server" Text="FU" />
<asp:CheckBox ID="ddlWSMB" runat="server" Text="WSMB" />
<asp:CheckBox ID="ddlWSFVI" runat="server" Text="WSFVI" />
<asp:CheckBox ID="ddlWSVI" runat="server" Text="WSVI" />
<asp:CheckBox ID="ddlWSVC" runat="server" Text="WSVC" />
<asp:CheckBox ID="ddlWSTot" runat="server" Text="WSTot" />
<asp:CheckBox ID="ddlLGMB" runat="server" Text="LGMB" />
<asp:CheckBox ID="ddlLGFVI" runat="server" Text="LGFVI" />
<asp:CheckBox ID="ddlLGVI" runat="server" Text="LGVI" />
<asp:CheckBox ID="ddlLGVC" runat="server" Text="LGVC" />
<asp:CheckBox ID="ddlLGTot" runat="server" Text="LGTot" />
<input type="hidden" id="RID" runat="server" value="EventAttendanceAd_hoc" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
