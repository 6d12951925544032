<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.ImpressionCard_SELDETIA" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Visitor card</title>
<script src="Scripts/Cards.js"></script></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblImpression" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="vsImpression" runat="server" />
<asp:Panel ID="pnTabs" runat="server" />
<input type="hidden" id="hSTabLink" runat="server" />
<asp:LinkButton ID="tbAboutYou" runat="server" Text="About you" OnClientClick="return showTab(0);" />
<asp:LinkButton ID="tbService" runat="server" Text="Today's service" OnClientClick="return showTab(1);" />
<div id="divaboutYou" runat="server">
<asp:RadioButtonList ID="rblTitle" runat="server" RepeatDirection="Horizontal" PG="pRoles,Person" PGField="Title" PGValue='<%# NZStr(TblPRoles.Rows(0)("Title")) %>'><asp:ListItem Value="Mr">Mr</asp:ListItem><asp:ListItem Value="Mrs">Mrs</asp:ListItem><asp:ListItem Value="Ms">Ms</asp:ListItem><asp:ListItem Value="Mdm">Mdm</asp:ListItem><asp:ListItem Value="Dr">Dr</asp:ListItem></asp:RadioButtonList>
Last name <asp:TextBox ID="LastName" runat="server" PG="pRoles,Person" PGField="LastName" Text='<%# NZStr(TblPRoles.Rows(0)("LastName")) %>' />
First name <asp:TextBox ID="FirstName" runat="server" PG="pRoles,Person" PGField="FirstName" Text='<%# NZStr(TblPRoles.Rows(0)("FirstName")) %>' />
Middle name <asp:TextBox ID="MiddleName" runat="server" PG="pRoles,Person" PGField="MiddleName" Text='<%# NZStr(TblPRoles.Rows(0)("MiddleName")) %>' />
Other name <asp:TextBox ID="OtherName" runat="server" PG="pRoles,Person" PGField="OtherName" Text='<%# NZStr(TblPRoles.Rows(0)("OtherName")) %>' />
<br />Birthday <asp:DropDownList ID="BirthdayDD" runat="server" PG="pRoles,Person" PGField="BirthdayDD" PGType="Numeric" PGValue='<%# NZStr(TblPRoles.Rows(0)("BirthdayDD")) %>'><asp:ListItem Value="">Day</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="6">6</asp:ListItem><asp:ListItem Value="7">7</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem><asp:ListItem Value="9">9</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="11">11</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="13">13</asp:ListItem><asp:ListItem Value="14">14</asp:ListItem><asp:ListItem Value="15">15</asp:ListItem><asp:ListItem Value="16">16</asp:ListItem><asp:ListItem Value="17">17</asp:ListItem><asp:ListItem Value="18">18</asp:ListItem><asp:ListItem Value="19">19</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="21">21</asp:ListItem><asp:ListItem Value="22">22</asp:ListItem><asp:ListItem Value="23">23</asp:ListItem><asp:ListItem Value="24">24</asp:ListItem><asp:ListItem Value="25">25</asp:ListItem><asp:ListItem Value="26">26</asp:ListItem><asp:ListItem Value="27">27</asp:ListItem><asp:ListItem Value="28">28</asp:ListItem><asp:ListItem Value="29">29</asp:ListItem><asp:ListItem Value="30">30</asp:ListItem><asp:ListItem Value="31">31</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="BirthdayMM" runat="server" PG="pRoles,Person" PGField="BirthdayMM" PGType="Numeric" PGValue='<%# NZStr(TblPRoles.Rows(0)("BirthdayMM")) %>'><asp:ListItem Value="">Month</asp:ListItem><asp:ListItem Value="1">Jan</asp:ListItem><asp:ListItem Value="2">Feb</asp:ListItem><asp:ListItem Value="3">Mar</asp:ListItem><asp:ListItem Value="4">Apr</asp:ListItem><asp:ListItem Value="5">May</asp:ListItem><asp:ListItem Value="6">Jun</asp:ListItem><asp:ListItem Value="7">Jul</asp:ListItem><asp:ListItem Value="8">Aug</asp:ListItem><asp:ListItem Value="9">Sep</asp:ListItem><asp:ListItem Value="10">Oct</asp:ListItem><asp:ListItem Value="11">Nov</asp:ListItem><asp:ListItem Value="12">Dec</asp:ListItem></asp:DropDownList>
<asp:TextBox ID="BirthdayYY" runat="server" AutoPostBack="true" Columns="4" PG="pRoles" PGField="BirthdayYY" Text='<%# NZStr(TblPRoles.Rows(0)("BirthdayYY")) %>' />
<asp:CustomValidator ID="BirthdayYY_Val" runat="server" ControlToValidate="BirthdayYY" OnServerValidate="ValidateYear" ErrorMessage="The birth year must be a number" Text="*" />
<asp:RadioButtonList ID="Sex" runat="server" RepeatDirection="Horizontal" PG="pRoles,Person" PGField="Sex" PGValue='<%# NZStr(TblPRoles.Rows(0)("Sex")) %>'><asp:ListItem Value="M">Male</asp:ListItem><asp:ListItem Value="F">Female</asp:ListItem></asp:RadioButtonList>
<asp:Label ID="EstAgeLbl" runat="server" Text="Estimated age" />
<asp:RadioButtonList ID="EstBirthdayYY" runat="server" RepeatDirection="Horizontal" PG="pRoles" PGField="EstBirthdayYY"><asp:ListItem Value="0-12|6">Under 13</asp:ListItem><asp:ListItem Value="13-19|16">13-19</asp:ListItem><asp:ListItem Value="20-29|25">20s</asp:ListItem><asp:ListItem Value="30-39|35">30s</asp:ListItem><asp:ListItem Value="40-49|45">40s</asp:ListItem><asp:ListItem Value="50-59|55">50s</asp:ListItem><asp:ListItem Value="60-150|65">60 and above</asp:ListItem></asp:RadioButtonList>
<br />Marital status <asp:RadioButton ID="MS_Single" runat="server" GroupName="MS" Text="Single" />
<asp:RadioButton ID="MS_Married" runat="server" GroupName="MS" Text="Married" />
Children <asp:TextBox ID="NoOfChildren" runat="server" Columns="2" />
<asp:RadioButton ID="MS_Divorced" runat="server" GroupName="MS" Text="Divorced" />
<asp:RadioButton ID="MS_Others" runat="server" GroupName="MS" Text="Others" />
<asp:TextBox ID="MS_OthersTxt" runat="server" />
<br />Languages <asp:CheckBoxList ID="Language" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="English">English</asp:ListItem><asp:ListItem Value="Mandarin">Mandarin</asp:ListItem><asp:ListItem Value="Malay">Malay</asp:ListItem><asp:ListItem Value="Tamil">Tamil</asp:ListItem><asp:ListItem Value="Dialect">Dialect</asp:ListItem></asp:CheckBoxList>
Tel <asp:TextBox ID="Tel1" runat="server" PG="pRoles,Role" PGField="Tel1" Text='<%# NZStr(TblPRoles.Rows(0)("Tel1")) %>' />
Fax <asp:TextBox ID="Fax" runat="server" />
Tel (office) <asp:TextBox ID="Tel2" runat="server" PG="pRoles,Role" PGField="Tel2" Text='<%# NZStr(TblPRoles.Rows(0)("Tel2")) %>' />
<asp:RequiredFieldValidator ID="Mobile_val" runat="server" ControlToValidate="Mobile" ErrorMessage="Mobile is required" Text="*" />
Mobile <asp:TextBox ID="Mobile" runat="server" PG="pRoles,Role" PGField="Mobile" Text='<%# NZStr(TblPRoles.Rows(0)("Mobile")) %>' />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="Email1" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="E-mail is not valid" Text="*" />
E-mail <asp:TextBox ID="Email1" runat="server" PG="pRoles,Role" PGField="Email1" Text='<%# NZStr(TblPRoles.Rows(0)("Email1")) %>' />
<asp:RegularExpressionValidator ID="Email2_Val" runat="server" ControlToValidate="Email2" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="Second e-mail is not valid" Text="*" />
E-mail 2 <asp:TextBox ID="Email2" runat="server" PG="pRoles,Role" PGField="Email2" Text='<%# NZStr(TblPRoles.Rows(0)("Email2")) %>' />
<br />Country <asp:DropDownList ID="Country" runat="server" PG="pRoles,Role" PGField="Country" PGValue='<%# NZStr(TblPRoles.Rows(0)("Country")) %>'><asp:ListItem Value="Singapore">Singapore</asp:ListItem><asp:ListItem Value="Malaysia">Malaysia</asp:ListItem><asp:ListItem Value="Indonesia">Indonesia</asp:ListItem><asp:ListItem Value="Others">Others</asp:ListItem></asp:DropDownList>
City <asp:TextBox ID="City" runat="server" />
State <asp:TextBox ID="State" runat="server" />
Postal code <asp:TextBox ID="PostalCode" runat="server" AutoPostBack="true" PG="pRoles,Role" PGField="PostalCode" Text='<%# NZStr(TblPRoles.Rows(0)("PostalCode")) %>' />
<asp:TextBox ID="AddrP3" runat="server" PG="pRoles,Role" PGField="AddrP3" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP3")) %>' />
Address <asp:TextBox ID="AddrP1" runat="server" PG="pRoles,Role" PGField="AddrP1" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP1")) %>' />
<asp:TextBox ID="AddrP2" runat="server" PG="pRoles,Role" PGField="AddrP2" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP2")) %>' />
<asp:TextBox ID="AddrP4" runat="server" PG="pRoles,Role" PGField="AddrP4" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP4")) %>' />
<br />Relationships <ict:iContactPickerACTB ID="actbPerson" runat="server" />
<asp:SqlDataSource ID="dsRelationship" runat="server" ConnectionString="<%$ AppSettings:iContact_ConnStr %>" SelectCommand="SELECT RelLookupID, RelKeyBA + N'/' + RelKeyAB AS Rel FROM tblCtcRelationSetUp ORDER BY RelationshipLevel, RelLookupID" />
<asp:DropDownList ID="Relationship" runat="server" DataSourceID="dsRelationship" DataTextField="Rel" DataValueField="RelLookupID" />
<div id="RelationInfo" runat="server"></div>
<div id="Relation" runat="server"></div>
<asp:Button ID="btnAddRelation" runat="server" Text="Add" CausesValidation="false" />
<asp:DataGrid ID="dgRelationship" runat="server" AutoGenerateColumns="false"><Columns>
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" CommandArgument='<%# Eval("LinkID") %>' Text="Remove" CausesValidation="false" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkRoleID" runat="server" CommandArgument='<%# Eval("RoleID_A") %>' Text='<%# Eval("DisplayName") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="RelKeyAB" HeaderText="Relationship" />
</Columns></asp:DataGrid>
<br />I am <asp:RadioButton ID="Iam_Working" runat="server" GroupName="Iam" Text="Working" />
at <asp:TextBox ID="Iam_WorkingAt" runat="server" />
as <asp:TextBox ID="Iam_WorkingAs" runat="server" />
<asp:RadioButton ID="Iam_NSF" runat="server" GroupName="Iam" Text="NSF" />
<asp:RadioButton ID="Iam_Student" runat="server" GroupName="Iam" Text="Student" />
at <asp:TextBox ID="Iam_CurrentSchool" runat="server" />
<asp:DropDownList ID="Iam_SchoolLevel" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="Primary">Primary</asp:ListItem><asp:ListItem Value="Secondary">Secondary</asp:ListItem><asp:ListItem Value="Pre-University">Pre-University</asp:ListItem><asp:ListItem Value="Diploma">Diploma</asp:ListItem><asp:ListItem Value="Degree">Degree</asp:ListItem><asp:ListItem Value="Postgraduate">Postgraduate</asp:ListItem></asp:DropDownList>
<asp:RadioButton ID="Iam_Retired" runat="server" GroupName="Iam" Text="Retired" />
<asp:RadioButton ID="Iam_Others" runat="server" GroupName="Iam" Text="Others" />
<asp:TextBox ID="Iam_OthersTxt" runat="server" />
</div>
<div id="divtodayService" runat="server">
<asp:Label ID="lblEventInfo" runat="server" />
<br />Event <telerik:RadComboBox ID="Subject" runat="server" AllowCustomText="true" AutoPostBack="true" EmptyMessage="-Select Event-" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" AutoPostBack="true" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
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
</div>
<asp:Button ID="btnChkDuplicates" runat="server" Text="Check duplicates" />
<asp:Button ID="btnSave" runat="server" Text="Save" />
<div id="blanket" runat="server" style="display:none"></div>
<div id="popUpDiv" runat="server" style="display:none">Possible duplicates: pick the person, or save as a new person.
<telerik:RadGrid ID="dgDuplicates" runat="server" DataKeyNames="RoleID"><Columns>
<telerik:GridBoundColumn DataField="FirstName" HeaderText="First name" /><telerik:GridBoundColumn DataField="MiddleName" HeaderText="Middle name" /><telerik:GridBoundColumn DataField="LastName" HeaderText="Last name" /><telerik:GridBoundColumn DataField="Mobile" HeaderText="Mobile" /><telerik:GridBoundColumn DataField="Email1" HeaderText="E-mail" />
<telerik:GridButtonColumn UniqueName="Use" CommandName="Update" Text="Use this person" />
</Columns></telerik:RadGrid>
<asp:Button ID="btnSaveAnyway" runat="server" Text="Save as a new person" />
</div>
<input type="hidden" id="hdDuplicates" runat="server" />
</form>
</body>
</html>
