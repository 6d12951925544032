<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.PreEventVisitorCard" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblTitle" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:ValidationSummary ID="vsImpression" runat="server" />
<div id="divaboutYou" runat="server"></div>
<asp:Label ID="MyGroups" runat="server" />
<asp:Label ID="lblCheckGroup" runat="server" />
<asp:Label ID="lblEventInfo" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<asp:Label ID="lblEventDateChkMsg" runat="server" />
<asp:Label ID="lblEventDateView" runat="server" />
<asp:RadioButtonList ID="rblTitle" runat="server" />
<asp:TextBox ID="LastName" runat="server" />
<asp:RequiredFieldValidator ID="FirstName_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="FirstName" runat="server" />
<asp:TextBox ID="MiddleName" runat="server" />
<asp:TextBox ID="OtherName" runat="server" />
<ict:iContactPickerACTB ID="InvitedBy" runat="server" />
<asp:DropDownList ID="RelationshipWGuest" runat="server" />
<div id="RelWGuestInfo" runat="server"></div>
<div id="RelWGuest" runat="server"></div>
<asp:RadioButtonList ID="Category" runat="server" />
<asp:RadioButtonList ID="FirstVisit" runat="server" />
<asp:Label ID="lblOpennessMnd" runat="server" />
<asp:RadioButtonList ID="Openness" runat="server" />
<asp:Label ID="lblBeforeChurchMnd" runat="server" />
<asp:RadioButtonList ID="BeforeChurch" runat="server" />
<asp:DropDownList ID="BirthdayDD" runat="server" />
<asp:DropDownList ID="BirthdayMM" runat="server" />
<asp:TextBox ID="BirthdayYY" runat="server" />
<asp:CustomValidator ID="BirthdayYY_Val" runat="server" />
<asp:RadioButtonList ID="Sex" runat="server" />
<asp:Label ID="EstAgeLbl" runat="server" />
<asp:RadioButtonList ID="EstBirthdayYY" runat="server" />
<asp:RadioButton ID="MS_Single" runat="server" />
<asp:RadioButton ID="MS_Married" runat="server" />
<asp:TextBox ID="NoOfChildren" runat="server" />
<asp:RadioButton ID="MS_Divorced" runat="server" />
<asp:RadioButton ID="MS_Others" runat="server" />
<asp:TextBox ID="MS_OthersTxt" runat="server" />
<asp:CheckBoxList ID="Language" runat="server" />
<asp:RadioButton ID="Iam_Working" runat="server" />
<asp:TextBox ID="Iam_WorkingAt" runat="server" />
<asp:TextBox ID="Iam_WorkingAs" runat="server" />
<asp:RadioButton ID="Iam_NSF" runat="server" />
<asp:RadioButton ID="Iam_Student" runat="server" />
<asp:TextBox ID="Iam_CurrentSchool" runat="server" />
<asp:DropDownList ID="Iam_SchoolLevel" runat="server" />
<asp:RadioButton ID="Iam_Retired" runat="server" />
<asp:RadioButton ID="Iam_Others" runat="server" />
<asp:TextBox ID="Iam_OthersTxt" runat="server" />
<asp:TextBox ID="Tel1" runat="server" />
<asp:TextBox ID="Mobile" runat="server" />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="Email1" runat="server" />
<ict:iContactPickerACTB ID="actbPerson" runat="server" />
<asp:DropDownList ID="Relationship" runat="server" />
<div id="RelationInfo" runat="server"></div>
<div id="Relation" runat="server"></div>
<asp:Button ID="btnAddRelation" runat="server" />
<asp:DataGrid ID="dgRelationship" runat="server" />
<asp:TextBox ID="ReasonsForVisit" runat="server" />
<asp:Label ID="lblPIERemarks" runat="server" />
<asp:TextBox ID="VisitRemarks" runat="server" />
<asp:Button ID="btnChkDuplicates" runat="server" />
<asp:Button ID="btnSave" runat="server" />
<div id="blanket" runat="server"></div>
<div id="popUpDiv" runat="server"></div>
<telerik:RadGrid ID="dgDuplicates" runat="server" />
<asp:Button ID="btnSaveAnyway" runat="server" />
<input type="hidden" id="hdDuplicates" runat="server" />
</form>
</body>
</html>
