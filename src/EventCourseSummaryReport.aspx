<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventCourseSummaryReport" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<input type="hidden" id="RID" runat="server" value="EventCourseSummaryReport" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
