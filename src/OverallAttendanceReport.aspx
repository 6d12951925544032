<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.OverallAttendanceReport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<div id="RadFormDecorator1" runat="server"></div>
<asp:Panel ID="pnSearch" runat="server">
From <telerik:RadDatePicker ID="dteFrom" runat="server" />
To <telerik:RadDatePicker ID="dteTo" runat="server" />
<icl:SingleClickButton ID="btnGenerate" runat="server" Text="Generate report" />
<asp:Label ID="lblMsg" runat="server" />
</asp:Panel>
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="dteTo" ErrorMessage="The end date is required" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="dteFrom" ErrorMessage="The start date is required" />
<input type="hidden" id="hdReportID" runat="server" value="OverallAttendance" />
<iframe id="fmPrintPDF" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
