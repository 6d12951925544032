<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.EventCourseEmail" %>
<script runat="server">
    ' Mono drops the form's onsubmit when it writes its own for the validators; .NET moves it into the submit statements, as here.
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        ClientScript.RegisterOnSubmitStatement(GetType(HtmlForm), "OnSubmitScript", Form.Attributes("onsubmit"))
        Form.Attributes.Remove("onsubmit")
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>E-mail to the group</title></head>
<body>
<form id="EventCourseEmailForm" runat="server" enctype="multipart/form-data" onsubmit="var s = document.getElementById('txtSubject'); s.value = encodeURIComponent(s.value);">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblInfo" runat="server" />
<table>
<tr><td>To</td><td><asp:CheckBoxList ID="ChkRecipient" runat="server" AutoPostBack="true" /> (<asp:Label ID="lblSL" runat="server" /> recipients)</td></tr>
<tr><td>Subject</td><td><asp:TextBox ID="txtSubject" runat="server" /><asp:RequiredFieldValidator ID="rfSubject" runat="server" ControlToValidate="txtSubject" ErrorMessage="Subject is required" /></td></tr>
<tr id="trEAddName" runat="server"><td>Sender name</td><td><asp:TextBox ID="txtSenderName" runat="server" /></td></tr>
<tr id="trEAdd" runat="server"><td>Reply address</td><td><asp:TextBox ID="txtReplyAdd" runat="server" /><asp:RequiredFieldValidator ID="rfReplyAdd" runat="server" ControlToValidate="txtReplyAdd" ErrorMessage="Reply address is required" />
<asp:RegularExpressionValidator ID="revReplyAdd" runat="server" ControlToValidate="txtReplyAdd" ValidationExpression="\S+@\S+\.\S+" ErrorMessage="Reply address is not valid" /></td></tr>
<tr><td id="tdMsg" runat="server">Message <asp:LinkButton ID="lbnPreview" runat="server" Text="Preview" OnClientClick="document.getElementById('frmPreview').src = document.getElementById('rbnKBURL').checked ? document.getElementById('txtKBURL').value : document.getElementById('txtUrlMsg').value; return false;" /></td>
<td id="tdMsgDetails" runat="server">
<asp:RadioButton ID="rbnExURL" runat="server" GroupName="Msg" Text="Web page" Checked="true" /> <asp:TextBox ID="txtUrlMsg" runat="server" />
<asp:RequiredFieldValidator ID="rfUrlMsg" runat="server" ControlToValidate="txtUrlMsg" ErrorMessage="The web page's address is required" EnableClientScript="false" />
<asp:RegularExpressionValidator ID="revUrlMsg" runat="server" ControlToValidate="txtUrlMsg" ValidationExpression="https?://\S+" ErrorMessage="The web page's address must start with http" /><br />
<asp:RadioButton ID="rbnKBURL" runat="server" GroupName="Msg" Text="Uploaded document" /> <asp:TextBox ID="txtKBURL" runat="server" ReadOnly="true" />
<asp:RequiredFieldValidator ID="rfvKBURL" runat="server" ControlToValidate="txtKBURL" ErrorMessage="Upload the document first" EnableClientScript="false" />
<ikb:RichTextAttachFile ID="rtaEdit" runat="server" />
</td></tr>
</table>
<iframe id="frmPreview" runat="server" style="width:100%;height:300px"></iframe>
<p>Test to <asp:TextBox ID="txtTestSend" runat="server" /> <icl:SingleClickConfirmationButton ID="btnTestSend" runat="server" Text="Send test" CausesValidation="false" /></p>
<icl:SingleClickConfirmationButton ID="btnSend" runat="server" Text="Send to all" />
<asp:Literal ID="litPKey" runat="server" />
</form>
</body>
</html>
