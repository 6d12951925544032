<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ContactImpression" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" />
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
<asp:Button ID="btnSave" runat="server" />
</form>
</body>
</html>
