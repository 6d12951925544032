<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.OverallAttendanceReport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<div id="RadFormDecorator1" runat="server"></div>
<asp:Panel ID="pnSearch" runat="server" />
<telerik:RadDatePicker ID="dteFrom" runat="server" />
<telerik:RadDatePicker ID="dteTo" runat="server" />
<icl:SingleClickButton ID="btnGenerate" runat="server" />
<asp:Label ID="lblMsg" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<input type="hidden" id="hdReportID" runat="server" />
<iframe id="fmPrintPDF" runat="server"></iframe>
</form>
</body>
</html>
