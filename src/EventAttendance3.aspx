<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendance3" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:ValidationSummary ID="vsAttendance" runat="server" />
<asp:Label ID="lblGroup" runat="server" />
<icl:ConfirmationLinkButton ID="Resync" runat="server" />
<asp:Label ID="lblEvent" runat="server" />
<asp:RequiredFieldValidator ID="Subject_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:Label ID="lblEventInfo" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" />
<asp:Label ID="lblEventDate" runat="server" />
<asp:Label ID="lblEventFrom" runat="server" />
<asp:RequiredFieldValidator ID="dtFrom_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" />
<asp:RequiredFieldValidator ID="dtTo_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<asp:Label ID="lblEventDateChkMsg" runat="server" />
<asp:Label ID="lblEventDateView" runat="server" />
<asp:Label ID="lblNoEvent" runat="server" />
<telerik:RadComboBox ID="cmbNoEventReason" runat="server" />
<input type="hidden" id="ShowOverallTakeAttn" runat="server" />
<div id="OverallTakeAttn" runat="server"></div>
<asp:Panel ID="PnlAA" runat="server" />
<asp:TextBox ID="AddnAtt1" runat="server" />
<asp:TextBox ID="AddnAtt2" runat="server" />
<asp:TextBox ID="AddnAtt3" runat="server" />
<asp:TextBox ID="AddnAtt4" runat="server" />
<asp:Panel ID="PnlR" runat="server" />
<asp:Label ID="lblReg" runat="server" />
<div id="chkPreRBtns" runat="server"></div>
<asp:Button ID="chkPreR" runat="server" />
<asp:Button ID="unchkPreR" runat="server" />
<div id="chkPostRBtns" runat="server"></div>
<asp:Button ID="chkPostR" runat="server" />
<asp:Button ID="unchkPostR" runat="server" />
<telerik:RadGrid ID="dgRegulars" runat="server" />
<asp:Panel ID="PnlI" runat="server" />
<asp:Label ID="lblIG" runat="server" />
<div id="chkPreIBtns" runat="server"></div>
<asp:Button ID="chkPreI" runat="server" />
<asp:Button ID="unchkPreI" runat="server" />
<div id="chkPostIBtns" runat="server"></div>
<asp:Button ID="chkPostI" runat="server" />
<asp:Button ID="unchkPostI" runat="server" />
<asp:Label ID="lblAddMsg" runat="server" />
<igw:RedirectLinkButton ID="rlbtnIntegrationGuest" runat="server" />
<telerik:RadGrid ID="dgIGNew" runat="server" />
<telerik:RadGrid ID="dgIG" runat="server" />
<asp:Label ID="lblRem" runat="server" />
<telerik:RadTextBox ID="txtRemarks" runat="server" />
<icl:SingleClickButton ID="btnSave" runat="server" />
<icl:SingleClickButton ID="btnCancel" runat="server" />
</form>
</body>
</html>
