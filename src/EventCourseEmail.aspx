<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventCourseEmail" %>
<!DOCTYPE html>
<html>
<body>
<form id="EventCourseEmailForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:Label ID="lblSL" runat="server" />
<asp:Label ID="lblInfo" runat="server" />
<asp:CheckBoxList ID="ChkRecipient" runat="server" />
<asp:RequiredFieldValidator ID="rfSubject" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtSubject" runat="server" />
<tr id="trEAddName" runat="server"></tr>
<asp:TextBox ID="txtSenderName" runat="server" />
<tr id="trEAdd" runat="server"></tr>
<asp:RegularExpressionValidator ID="revReplyAdd" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RequiredFieldValidator ID="rfReplyAdd" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="txtReplyAdd" runat="server" />
<td id="tdMsg" runat="server"></td>
<asp:LinkButton ID="lbnPreview" runat="server" />
<asp:RequiredFieldValidator ID="rfUrlMsg" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RegularExpressionValidator ID="revUrlMsg" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RequiredFieldValidator ID="rfvKBURL" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<td id="tdMsgDetails" runat="server"></td>
<asp:RadioButton ID="rbnExURL" runat="server" />
<asp:TextBox ID="txtUrlMsg" runat="server" />
<asp:RadioButton ID="rbnKBURL" runat="server" />
<asp:TextBox ID="txtKBURL" runat="server" />
<ikb:RichTextAttachFile ID="rtaEdit" runat="server" />
<iframe id="frmPreview" runat="server"></iframe>
<asp:TextBox ID="txtTestSend" runat="server" />
<icl:SingleClickConfirmationButton ID="btnTestSend" runat="server" />
<icl:SingleClickConfirmationButton ID="btnSend" runat="server" />
<asp:Literal ID="litPKey" runat="server" />
</form>
</body>
</html>
