<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.PreEventVisitorCard" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Visitor card</title>
<script src="Scripts/Cards.js"></script></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblTitle" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="vsImpression" runat="server" />
<div id="divaboutYou" runat="server">
<asp:Label ID="MyGroups" runat="server" />
<asp:Label ID="lblCheckGroup" runat="server" />
<asp:Label ID="lblEventInfo" runat="server" />
<br />Event <telerik:RadComboBox ID="Subject" runat="server" AllowCustomText="true" AutoPostBack="true" EmptyMessage="-Select Event-" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" AutoPostBack="true" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" />
<asp:Label ID="lblEventDateChkMsg" runat="server" Text="Please check the event date:" />
<asp:Label ID="lblEventDateView" runat="server" />
<asp:RadioButtonList ID="rblTitle" runat="server" RepeatDirection="Horizontal" PG="pRoles,Person" PGField="Title" PGValue='<%# NZStr(TblPRoles.Rows(0)("Title")) %>'><asp:ListItem Value="Mr">Mr</asp:ListItem><asp:ListItem Value="Mrs">Mrs</asp:ListItem><asp:ListItem Value="Ms">Ms</asp:ListItem><asp:ListItem Value="Mdm">Mdm</asp:ListItem><asp:ListItem Value="Dr">Dr</asp:ListItem></asp:RadioButtonList>
Last name <asp:TextBox ID="LastName" runat="server" PG="pRoles,Person" PGField="LastName" Text='<%# NZStr(TblPRoles.Rows(0)("LastName")) %>' />
<asp:RequiredFieldValidator ID="FirstName_Val" runat="server" ControlToValidate="FirstName" ErrorMessage="First name is required" Text="*" />
First name <asp:TextBox ID="FirstName" runat="server" PG="pRoles,Person" PGField="FirstName" Text='<%# NZStr(TblPRoles.Rows(0)("FirstName")) %>' />
Middle name <asp:TextBox ID="MiddleName" runat="server" PG="pRoles,Person" PGField="MiddleName" Text='<%# NZStr(TblPRoles.Rows(0)("MiddleName")) %>' />
Other name <asp:TextBox ID="OtherName" runat="server" PG="pRoles,Person" PGField="OtherName" Text='<%# NZStr(TblPRoles.Rows(0)("OtherName")) %>' />
<br />Invited by <ict:iContactPickerACTB ID="InvitedBy" runat="server" />
<asp:SqlDataSource ID="dsRelWGuest" runat="server" ConnectionString="<%$ AppSettings:iContact_ConnStr %>" SelectCommand="SELECT RelLookupID, RelKeyBA + N'/' + RelKeyAB AS Rel FROM tblCtcRelationSetUp ORDER BY RelationshipLevel, RelLookupID" />
Relationship with guest <asp:DropDownList ID="RelationshipWGuest" runat="server" DataSourceID="dsRelWGuest" DataTextField="Rel" DataValueField="RelLookupID" AppendDataBoundItems="true"><asp:ListItem Value="0">-Select Relationship-</asp:ListItem></asp:DropDownList>
<div id="RelWGuestInfo" runat="server"></div>
<div id="RelWGuest" runat="server"></div>
<asp:SqlDataSource ID="dsCategory" runat="server" ConnectionString="<%$ AppSettings:iContact_ConnStr %>" SelectCommand="SELECT GroupID, GroupName FROM tblCtcGroups WHERE GroupType = N'Pre-Event' ORDER BY GroupName" />
Category <asp:RadioButtonList ID="Category" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" DataSourceID="dsCategory" DataTextField="GroupName" DataValueField="GroupID" />
<br />Is this your first visit? <asp:RadioButtonList ID="FirstVisit" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">First time</asp:ListItem><asp:ListItem Value="2">Second time</asp:ListItem><asp:ListItem Value="3">More than twice</asp:ListItem></asp:RadioButtonList>
<asp:Label ID="lblOpennessMnd" runat="server" Text="*" ForeColor="Red" />
Openness <asp:RadioButtonList ID="Openness" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:RadioButtonList>
<asp:Label ID="lblBeforeChurchMnd" runat="server" Text="*" ForeColor="Red" />
Church before <asp:RadioButtonList ID="BeforeChurch" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">-</asp:ListItem><asp:ListItem Value="Never">Never</asp:ListItem><asp:ListItem Value="Occasionally">Occasionally</asp:ListItem><asp:ListItem Value="Regularly">Regularly</asp:ListItem></asp:RadioButtonList>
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
Tel <asp:TextBox ID="Tel1" runat="server" PG="pRoles,Role" PGField="Tel1" Text='<%# NZStr(TblPRoles.Rows(0)("Tel1")) %>' />
Mobile <asp:TextBox ID="Mobile" runat="server" PG="pRoles,Role" PGField="Mobile" Text='<%# NZStr(TblPRoles.Rows(0)("Mobile")) %>' />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="Email1" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="E-mail is not valid" Text="*" />
E-mail <asp:TextBox ID="Email1" runat="server" PG="pRoles,Role" PGField="Email1" Text='<%# NZStr(TblPRoles.Rows(0)("Email1")) %>' />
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
<br />Reasons for visit <asp:TextBox ID="ReasonsForVisit" runat="server" />
<asp:Label ID="lblPIERemarks" runat="server" Text="* required when openness is 3 or more" ForeColor="Red" />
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
