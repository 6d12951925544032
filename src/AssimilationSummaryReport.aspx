<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationSummaryReport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="ScriptManager1" runat="server" />
Year <asp:TextBox ID="txtYear" runat="server" />
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<input type="hidden" id="RID" runat="server" value="AssimilationSummaryReport" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
