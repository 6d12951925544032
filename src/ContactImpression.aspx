<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.ContactImpression" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Visitor card</title>
<script src="Scripts/Cards.js"></script></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
Event <telerik:RadComboBox ID="Subject" runat="server" AutoPostBack="true" DataTextField="Subject" DataValueField="ContactID" AppendDataBoundItems="true"><telerik:RadComboBoxItem Text="-Select Event-" Value="" /></telerik:RadComboBox>
<br />Invited by <ict:iContactPickerACTB ID="InvitedBy" runat="server" />
<br />Is this your first visit? <asp:RadioButtonList ID="FirstVisit" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">First time</asp:ListItem><asp:ListItem Value="2">Second time</asp:ListItem><asp:ListItem Value="3">More than twice</asp:ListItem></asp:RadioButtonList>
Openness <asp:RadioButtonList ID="Openness" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:RadioButtonList>
Church before <asp:RadioButtonList ID="BeforeChurch" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">-</asp:ListItem><asp:ListItem Value="Never">Never</asp:ListItem><asp:ListItem Value="Occasionally">Occasionally</asp:ListItem><asp:ListItem Value="Regularly">Regularly</asp:ListItem></asp:RadioButtonList>
Overall impression <asp:RadioButtonList ID="OverallImpression" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:RadioButtonList>
I liked <asp:CheckBox ID="ILike_Interaction" runat="server" Text="Interaction" />
<asp:CheckBox ID="ILike_Worship" runat="server" Text="Worship" />
<asp:CheckBox ID="ILike_Atmosphere" runat="server" Text="Atmosphere" />
<asp:CheckBox ID="ILike_Message" runat="server" Text="Message" />
<asp:CheckBox ID="ILike_Ministry" runat="server" Text="Ministry" />
<asp:CheckBox ID="ILike_Others" runat="server" Text="Others" />
<asp:TextBox ID="ILike_OthersTxt" runat="server" />
The people were <asp:RadioButtonList ID="PeopleImpression" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">-</asp:ListItem><asp:ListItem Value="Friendly">Friendly</asp:ListItem><asp:ListItem Value="Neutral">Neutral</asp:ListItem><asp:ListItem Value="Unfriendly">Unfriendly</asp:ListItem></asp:RadioButtonList>
<br />I would like to <asp:RadioButton ID="LikeTo_ComeAgain" runat="server" GroupName="LikeTo" Text="Come again" />
<asp:RadioButton ID="LikeTo_KnowMore" runat="server" GroupName="LikeTo" Text="Know more about Jesus" />
<asp:RadioButton ID="LikeTo_KnowBecomeC" runat="server" GroupName="LikeTo" Text="Know how to become a Christian" />
<asp:RadioButton ID="LikeTo_KnowBecomeCBut" runat="server" GroupName="LikeTo" Text="Become a Christian but" />
<asp:TextBox ID="LikeTo_KnowBecomeCButTxt" runat="server" />
<asp:RadioButton ID="LikeTo_NotNow" runat="server" GroupName="LikeTo" Text="Not now" />
<br />I am a Christian: <asp:RadioButton ID="IamC_New" runat="server" GroupName="IamC" Text="New Christian" />
<asp:RadioButton ID="IamC_Occasional" runat="server" GroupName="IamC" Text="Occasional church-goer" />
<asp:RadioButton ID="IamC_Renew" runat="server" GroupName="IamC" Text="Renewing my faith" />
<asp:RadioButton ID="IamC_LookingForChurch" runat="server" GroupName="IamC" Text="Looking for a church" />
<asp:RadioButton ID="IamC_AttAnotherChurch" runat="server" GroupName="IamC" Text="Attending another church" />
<asp:TextBox ID="IamC_AttAnotherChurchTxt" runat="server" />
<br />God wants me to <asp:TextBox ID="GodWantsMeTo" runat="server" />
Please pray for <asp:TextBox ID="PlsPrayFor" runat="server" />
<br />Reasons for visit <asp:TextBox ID="ReasonsForVisit" runat="server" />
Remarks <asp:TextBox ID="VisitRemarks" runat="server" TextMode="MultiLine" />
<asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
