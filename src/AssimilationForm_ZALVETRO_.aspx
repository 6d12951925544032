<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.AssimilationForm_ZALVETRO_" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Follow-up</title>
<script src="Scripts/Cards.js"></script></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="vsAssimilation" runat="server" />
<div id="divaboutYou" runat="server">
<asp:RadioButtonList ID="rblTitle" runat="server" RepeatDirection="Horizontal" PG="pRoles,Person" PGField="Title" PGValue='<%# NZStr(TblPRoles.Rows(0)("Title")) %>'><asp:ListItem Value="Mr">Mr</asp:ListItem><asp:ListItem Value="Mrs">Mrs</asp:ListItem><asp:ListItem Value="Ms">Ms</asp:ListItem><asp:ListItem Value="Mdm">Mdm</asp:ListItem><asp:ListItem Value="Dr">Dr</asp:ListItem></asp:RadioButtonList>
Last name <asp:TextBox ID="LastName" runat="server" PG="pRoles,Person" PGField="LastName" Text='<%# NZStr(TblPRoles.Rows(0)("LastName")) %>' />
First name <asp:TextBox ID="FirstName" runat="server" PG="pRoles,Person" PGField="FirstName" Text='<%# NZStr(TblPRoles.Rows(0)("FirstName")) %>' />
Middle name <asp:TextBox ID="MiddleName" runat="server" PG="pRoles,Person" PGField="MiddleName" Text='<%# NZStr(TblPRoles.Rows(0)("MiddleName")) %>' />
Other name <asp:TextBox ID="OtherName" runat="server" PG="pRoles,Person" PGField="OtherName" Text='<%# NZStr(TblPRoles.Rows(0)("OtherName")) %>' />
Age <asp:TextBox ID="EstAge" runat="server" Columns="3" />
<asp:RadioButtonList ID="Sex" runat="server" RepeatDirection="Horizontal" PG="pRoles,Person" PGField="Sex" PGValue='<%# NZStr(TblPRoles.Rows(0)("Sex")) %>'><asp:ListItem Value="M">Male</asp:ListItem><asp:ListItem Value="F">Female</asp:ListItem></asp:RadioButtonList>
<br />Marital status <asp:RadioButton ID="MS_Single" runat="server" GroupName="MS" Text="Single" />
<asp:RadioButton ID="MS_Married" runat="server" GroupName="MS" Text="Married" />
Children <asp:TextBox ID="NoOfChildren" runat="server" Columns="2" />
<asp:RadioButton ID="MS_Divorced" runat="server" GroupName="MS" Text="Divorced" />
<asp:RadioButton ID="MS_Others" runat="server" GroupName="MS" Text="Others" />
<asp:TextBox ID="MS_OthersTxt" runat="server" />
Church <asp:TextBox ID="Church" runat="server" />
Occupation <asp:TextBox ID="Occupation" runat="server" />
<br />Best time to call <asp:TextBox ID="CtcDay" runat="server" PG="Asm" PGField="CtcDay" Text='<%# NZStr(TblAsm.Rows(0)("CtcDay")) %>' />
<asp:TextBox ID="CtcTime" runat="server" PG="Asm" PGField="CtcTime" Text='<%# NZStr(TblAsm.Rows(0)("CtcTime")) %>' />
<asp:RadioButtonList ID="CtcAMPM" runat="server" RepeatDirection="Horizontal" PG="Asm" PGField="CtcAMPM" PGValue='<%# NZStr(TblAsm.Rows(0)("CtcAMPM")) %>'><asp:ListItem Value="AM">AM</asp:ListItem><asp:ListItem Value="PM">PM</asp:ListItem></asp:RadioButtonList>
Mobile <asp:TextBox ID="Mobile" runat="server" PG="pRoles,Role" PGField="Mobile" Text='<%# NZStr(TblPRoles.Rows(0)("Mobile")) %>' />
Tel (office) <asp:TextBox ID="Tel2" runat="server" PG="pRoles,Role" PGField="Tel2" Text='<%# NZStr(TblPRoles.Rows(0)("Tel2")) %>' />
Tel <asp:TextBox ID="Tel1" runat="server" PG="pRoles,Role" PGField="Tel1" Text='<%# NZStr(TblPRoles.Rows(0)("Tel1")) %>' />
<asp:RegularExpressionValidator ID="Email1_Val" runat="server" ControlToValidate="Email1" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="E-mail is not valid" Text="*" />
E-mail <asp:TextBox ID="Email1" runat="server" PG="pRoles,Role" PGField="Email1" Text='<%# NZStr(TblPRoles.Rows(0)("Email1")) %>' />
Postal code <asp:TextBox ID="PostalCode" runat="server" AutoPostBack="true" PG="pRoles,Role" PGField="PostalCode" Text='<%# NZStr(TblPRoles.Rows(0)("PostalCode")) %>' />
<br />Country <asp:DropDownList ID="Country" runat="server" PG="pRoles,Role" PGField="Country" PGValue='<%# NZStr(TblPRoles.Rows(0)("Country")) %>'><asp:ListItem Value="Singapore">Singapore</asp:ListItem><asp:ListItem Value="Malaysia">Malaysia</asp:ListItem><asp:ListItem Value="Indonesia">Indonesia</asp:ListItem><asp:ListItem Value="Others">Others</asp:ListItem></asp:DropDownList>
Address <asp:TextBox ID="AddrP1" runat="server" PG="pRoles,Role" PGField="AddrP1" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP1")) %>' />
<asp:TextBox ID="AddrP2" runat="server" PG="pRoles,Role" PGField="AddrP2" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP2")) %>' />
City <asp:TextBox ID="City" runat="server" />
<asp:TextBox ID="AddrP3" runat="server" PG="pRoles,Role" PGField="AddrP3" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP3")) %>' />
State <asp:TextBox ID="State" runat="server" />
<asp:TextBox ID="AddrP4" runat="server" PG="pRoles,Role" PGField="AddrP4" Text='<%# NZStr(TblPRoles.Rows(0)("AddrP4")) %>' />
<br />Decision <asp:RadioButtonList ID="DecisionType" runat="server" RepeatDirection="Horizontal" PG="Asm" PGField="DecisionType" PGLookup="Asm.Decision" PGValue='<%# NZStr(TblAsm.Rows(0)("DecisionType")) %>' />
<br />Invited by <ict:iContactPickerACTB ID="InvitedByRoleID" runat="server" />
<asp:SqlDataSource ID="dsRelWGuest" runat="server" ConnectionString="<%$ AppSettings:iContact_ConnStr %>" SelectCommand="SELECT RelLookupID, RelKeyBA + N'/' + RelKeyAB AS Rel FROM tblCtcRelationSetUp ORDER BY RelationshipLevel, RelLookupID" />
Relationship with guest <asp:DropDownList ID="RelationshipWGuest" runat="server" DataSourceID="dsRelWGuest" DataTextField="Rel" DataValueField="RelLookupID" AppendDataBoundItems="true"><asp:ListItem Value="0">-Select Relationship-</asp:ListItem></asp:DropDownList>
<div id="RelWGuestInfo" runat="server"></div>
<div id="RelWGuest" runat="server"></div>
<br />Event date <asp:RequiredFieldValidator ID="reqEventDate" runat="server" ControlToValidate="dtTo" ErrorMessage="Please enter the Event Date" Text="*" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" PG="Asm" PGField="EntryDate" DbSelectedDate='<%# TblAsm.Rows(0)("EntryDate") %>' />
<br />Entry point <asp:RequiredFieldValidator ID="reqEntryPoint" runat="server" ControlToValidate="EntryPoint" ErrorMessage="Please select the Entry Point" Text="*" />
<asp:DropDownList ID="EntryPoint" runat="server" PG="Asm" PGField="EntryPoint" PGLookup="Asm.EntryPoint"><asp:ListItem Value="">-Select-</asp:ListItem></asp:DropDownList>
Other <asp:TextBox ID="OthEntryPoint" runat="server" />
<br />Category <asp:RequiredFieldValidator ID="reqCategory" runat="server" ControlToValidate="Category" ErrorMessage="Please select a Category" Text="*" />
<asp:RadioButtonList ID="Category" runat="server" RepeatDirection="Horizontal" PG="Asm" PGField="Category" PGLookup="Asm.Category" PGValue='<%# NZStr(TblAsm.Rows(0)("Category")) %>' />
<br />Counsellor <ict:iContactPickerACTB ID="CounsellorRoleID" runat="server" />
Follow-up by <ict:iContactPickerACTB ID="FollowupRoleID" runat="server" />
<br />Assigned group <ict:iContactPickerGRTB ID="AssignedGroupID" runat="server" />
<br />Remarks <asp:TextBox ID="Remarks" runat="server" TextMode="MultiLine" PG="Asm" PGField="Remarks" Text='<%# NZStr(TblAsm.Rows(0)("Remarks")) %>' />
Assimilated to <asp:TextBox ID="AssimilatedToRemarks" runat="server" TextMode="MultiLine" PG="Asm" PGField="AssimilatedToRemarks" Text='<%# NZStr(TblAsm.Rows(0)("AssimilatedToRemarks")) %>' />
</div>
<asp:Button ID="btnChkDuplicates" runat="server" Text="Check duplicates" />
<asp:Button ID="btnSave" runat="server" Text="Save" />
<icl:ConfirmationButton ID="btnDelete" runat="server" Text="Delete" CausesValidation="false" ConfirmationMessage="Delete this follow-up record and its log?" />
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
