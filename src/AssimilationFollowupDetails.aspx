<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationFollowupDetails" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<asp:Label ID="lblName" runat="server" />
<div id="divMsgs" runat="server"></div>
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<telerik:RadGrid ID="RadGrid1" runat="server" />
</form>
</body>
</html>
