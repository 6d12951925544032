<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceKPI" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
Report <asp:DropDownList ID="ddlreporttype" runat="server" AutoPostBack="true"><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Quarterly</asp:ListItem><asp:ListItem>Yearly</asp:ListItem></asp:DropDownList>
Year <asp:DropDownList ID="ddlyearly" runat="server" AutoPostBack="true" />
From <telerik:RadDatePicker ID="DateFrom" runat="server" />
<asp:DropDownList ID="ddlweekly" runat="server" />
<asp:DropDownList ID="ddlmonthly" runat="server" Visible="false"><asp:ListItem Value="1">Jan</asp:ListItem><asp:ListItem Value="2">Feb</asp:ListItem><asp:ListItem Value="3">Mar</asp:ListItem><asp:ListItem Value="4">Apr</asp:ListItem><asp:ListItem Value="5">May</asp:ListItem><asp:ListItem Value="6">Jun</asp:ListItem><asp:ListItem Value="7">Jul</asp:ListItem><asp:ListItem Value="8">Aug</asp:ListItem><asp:ListItem Value="9">Sep</asp:ListItem><asp:ListItem Value="10">Oct</asp:ListItem><asp:ListItem Value="11">Nov</asp:ListItem><asp:ListItem Value="12">Dec</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="ddlquarterly" runat="server" Visible="false"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem></asp:DropDownList>
<asp:RadioButtonList ID="rblOutputFormat" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="HTML4">Web page</asp:ListItem></asp:RadioButtonList>
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<input type="hidden" id="RID" runat="server" value="iViewEventAttendanceKPI" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
