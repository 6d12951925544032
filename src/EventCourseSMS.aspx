<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventCourseSMS" %>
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
<head><title>SMS to the group</title></head>
<body>
<form id="EventCourseSMSForm" runat="server" onsubmit="var s = document.getElementById('txtSubject'); s.value = encodeURIComponent(s.value);">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:ValidationSummary ID="vsThisPage" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblInfo" runat="server" />
<table>
<tr><td>To</td><td><asp:CheckBoxList ID="ChkRecipient" runat="server" AutoPostBack="true" /> (<asp:Label ID="lblSL" runat="server" /> recipients)</td></tr>
<tr><td>Subject</td><td><asp:TextBox ID="txtSubject" runat="server" /><asp:RequiredFieldValidator ID="rfSubject" runat="server" ControlToValidate="txtSubject" ErrorMessage="Subject is required" /></td></tr>
<tr><td id="tdMsg" runat="server">Message <asp:LinkButton ID="lbnPreview" runat="server" Text="Preview" OnClientClick="alert(document.getElementById('txtmsg').value); return false;" /></td>
<td id="tdMsgDetails" runat="server"><asp:TextBox ID="txtmsg" runat="server" TextMode="MultiLine" MaxLength="160" /></td></tr>
</table>
<p>Test to <asp:TextBox ID="txtTestSend" runat="server" /> <icl:SingleClickConfirmationButton ID="btnTestSend" runat="server" Text="Send test" CausesValidation="false" /></p>
<icl:SingleClickConfirmationButton ID="btnSend" runat="server" Text="Send to all" />
<asp:Literal ID="litPKey" runat="server" />
</form>
</body>
</html>
