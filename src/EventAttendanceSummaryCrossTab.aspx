<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendanceSummaryCrossTab" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
From <telerik:RadDatePicker ID="DateFrom" runat="server" />
To <telerik:RadDatePicker ID="DateTo" runat="server" />
<asp:RadioButtonList ID="rblOutputFormat" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="HTML4">Web page</asp:ListItem></asp:RadioButtonList>
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<input type="hidden" id="RID" runat="server" value="EventAttendanceSummaryCrossTab" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
