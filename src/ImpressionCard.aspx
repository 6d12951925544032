<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ImpressionCard" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblImpression" runat="server" />
<asp:Label ID="lblError" runat="server" />
<asp:ValidationSummary ID="vsImpression" runat="server" />
<asp:Panel ID="pnTabs" runat="server" />
<input type="hidden" id="hSTabLink" runat="server" />
<asp:LinkButton ID="tbAboutYou" runat="server" />
<asp:LinkButton ID="tbService" runat="server" />
<div id="divaboutYou" runat="server"></div>
<asp:RadioButtonList ID="rblTitle" runat="server" />
<asp:TextBox ID="LastName" runat="server" />
<asp:TextBox ID="FirstName" runat="server" />
<asp:TextBox ID="MiddleName" runat="server" />
<asp:TextBox ID="OtherName" runat="server" />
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
<asp:TextBox ID="Tel1" runat="server" />
<asp:TextBox ID="Fax" runat="server" />
<asp:TextBox ID="Tel2" runat="server" />
<asp:RequiredFieldValidator ID="Mobile_val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="Mobile" runat="server" />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="Email1" runat="server" />
<asp:RegularExpressionValidator ID="Email2_Val" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:TextBox ID="Email2" runat="server" />
<asp:DropDownList ID="Country" runat="server" />
<asp:TextBox ID="City" runat="server" />
<asp:TextBox ID="State" runat="server" />
<asp:TextBox ID="PostalCode" runat="server" />
<asp:TextBox ID="AddrP3" runat="server" />
<asp:TextBox ID="AddrP1" runat="server" />
<asp:TextBox ID="AddrP2" runat="server" />
<asp:TextBox ID="AddrP4" runat="server" />
<ict:iContactPickerACTB ID="actbPerson" runat="server" />
<asp:DropDownList ID="Relationship" runat="server" />
<div id="RelationInfo" runat="server"></div>
<div id="Relation" runat="server"></div>
<asp:Button ID="btnAddRelation" runat="server" />
<asp:DataGrid ID="dgRelationship" runat="server" />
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
<div id="divtodayService" runat="server"></div>
<asp:Label ID="lblEventInfo" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<ict:iContactPickerACTB ID="InvitedBy" runat="server" />
<asp:RadioButtonList ID="FirstVisit" runat="server" />
<asp:RadioButtonList ID="Openness" runat="server" />
<asp:RadioButtonList ID="BeforeChurch" runat="server" />
<asp:RadioButtonList ID="OverallImpression" runat="server" />
<asp:CheckBox ID="ILike_Interaction" runat="server" />
<asp:CheckBox ID="ILike_Worship" runat="server" />
<asp:CheckBox ID="ILike_Atmosphere" runat="server" />
<asp:CheckBox ID="ILike_Message" runat="server" />
<asp:CheckBox ID="ILike_Ministry" runat="server" />
<asp:CheckBox ID="ILike_Others" runat="server" />
<asp:TextBox ID="ILike_OthersTxt" runat="server" />
<asp:RadioButtonList ID="PeopleImpression" runat="server" />
<asp:RadioButton ID="LikeTo_ComeAgain" runat="server" />
<asp:RadioButton ID="LikeTo_KnowMore" runat="server" />
<asp:RadioButton ID="LikeTo_KnowBecomeC" runat="server" />
<asp:RadioButton ID="LikeTo_KnowBecomeCBut" runat="server" />
<asp:TextBox ID="LikeTo_KnowBecomeCButTxt" runat="server" />
<asp:RadioButton ID="LikeTo_NotNow" runat="server" />
<asp:RadioButton ID="IamC_New" runat="server" />
<asp:RadioButton ID="IamC_Occasional" runat="server" />
<asp:RadioButton ID="IamC_Renew" runat="server" />
<asp:RadioButton ID="IamC_LookingForChurch" runat="server" />
<asp:RadioButton ID="IamC_AttAnotherChurch" runat="server" />
<asp:TextBox ID="IamC_AttAnotherChurchTxt" runat="server" />
<asp:TextBox ID="GodWantsMeTo" runat="server" />
<asp:TextBox ID="PlsPrayFor" runat="server" />
<asp:TextBox ID="ReasonsForVisit" runat="server" />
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
