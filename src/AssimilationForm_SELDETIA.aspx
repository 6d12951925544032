<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.AssimilationForm_SELDETIA" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:ValidationSummary ID="vsAssimilation" runat="server" />
<div id="divaboutYou" runat="server"></div>
<asp:RadioButtonList ID="rblTitle" runat="server" />
<asp:TextBox ID="LastName" runat="server" />
<asp:TextBox ID="FirstName" runat="server" />
<asp:TextBox ID="MiddleName" runat="server" />
<asp:TextBox ID="OtherName" runat="server" />
<asp:TextBox ID="EstAge" runat="server" />
<asp:RadioButtonList ID="Sex" runat="server" />
<asp:RadioButton ID="MS_Single" runat="server" />
<asp:RadioButton ID="MS_Married" runat="server" />
<asp:TextBox ID="NoOfChildren" runat="server" />
<asp:RadioButton ID="MS_Divorced" runat="server" />
<asp:RadioButton ID="MS_Others" runat="server" />
<asp:TextBox ID="MS_OthersTxt" runat="server" />
<asp:TextBox ID="CtcDay" runat="server" />
<asp:TextBox ID="CtcTime" runat="server" />
<asp:RadioButtonList ID="CtcAMPM" runat="server" />
<asp:TextBox ID="Mobile" runat="server" />
<asp:TextBox ID="Tel2" runat="server" />
<asp:TextBox ID="Tel1" runat="server" />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="Email1" runat="server" />
<asp:TextBox ID="PostalCode" runat="server" />
<asp:DropDownList ID="Country" runat="server" />
<asp:TextBox ID="AddrP1" runat="server" />
<asp:TextBox ID="AddrP2" runat="server" />
<asp:TextBox ID="City" runat="server" />
<asp:TextBox ID="AddrP3" runat="server" />
<asp:TextBox ID="State" runat="server" />
<asp:TextBox ID="AddrP4" runat="server" />
<asp:RadioButtonList ID="DecisionType" runat="server" />
<ict:iContactPickerACTB ID="InvitedByRoleID" runat="server" />
<asp:DropDownList ID="RelationshipWGuest" runat="server" />
<div id="RelWGuestInfo" runat="server"></div>
<div id="RelWGuest" runat="server"></div>
<asp:RequiredFieldValidator ID="reqEventDate" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<asp:RequiredFieldValidator ID="reqEntryPoint" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:DropDownList ID="EntryPoint" runat="server" />
<asp:TextBox ID="OthEntryPoint" runat="server" />
<asp:RequiredFieldValidator ID="reqCategory" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RadioButtonList ID="Category" runat="server" />
<ict:iContactPickerACTB ID="CounsellorRoleID" runat="server" />
<ict:iContactPickerACTB ID="FollowupRoleID" runat="server" />
<ict:iContactPickerGRTB ID="AssignedGroupID" runat="server" />
<asp:TextBox ID="Remarks" runat="server" />
<asp:TextBox ID="AssimilatedToRemarks" runat="server" />
<asp:Button ID="btnChkDuplicates" runat="server" />
<asp:Button ID="btnSave" runat="server" />
<icl:ConfirmationButton ID="btnDelete" runat="server" />
<div id="blanket" runat="server"></div>
<div id="popUpDiv" runat="server"></div>
<telerik:RadGrid ID="dgDuplicates" runat="server" />
<asp:Button ID="btnSaveAnyway" runat="server" />
<input type="hidden" id="hdDuplicates" runat="server" />
</form>
</body>
</html>
