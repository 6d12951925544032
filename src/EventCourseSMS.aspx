<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventCourseSMS" %>
<!DOCTYPE html>
<html>
<body>
<form id="EventCourseSMSForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:Label ID="lblSL" runat="server" />
<asp:Label ID="lblInfo" runat="server" />
<asp:CheckBoxList ID="ChkRecipient" runat="server" />
<asp:RequiredFieldValidator ID="rfSubject" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtSubject" runat="server" />
<td id="tdMsg" runat="server"></td>
<asp:LinkButton ID="lbnPreview" runat="server" />
<td id="tdMsgDetails" runat="server"></td>
<asp:TextBox ID="txtmsg" runat="server" />
<asp:TextBox ID="txtTestSend" runat="server" />
<icl:SingleClickConfirmationButton ID="btnTestSend" runat="server" />
<icl:SingleClickConfirmationButton ID="btnSend" runat="server" />
<asp:Literal ID="litPKey" runat="server" />
</form>
</body>
</html>
