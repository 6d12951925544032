<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventAttendance3" %>
<!DOCTYPE html>
<html>
<head><title>Attendance</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<script src="Scripts/Attendance.js"></script>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="vsAttendance" runat="server" />
<h2><asp:Label ID="lblGroup" runat="server" /></h2>
<icl:ConfirmationLinkButton ID="Resync" runat="server" Text="Bring in new group members" ConfirmationMessage="Save this attendance and add the group's new members to it?" /><br />
<asp:Label ID="lblEvent" runat="server" Text="Event" />
<asp:RequiredFieldValidator ID="Subject_Val" runat="server" ControlToValidate="Subject" ErrorMessage="Event Name is required" Text="*" />
<asp:Label ID="lblEventInfo" runat="server" />
<telerik:RadComboBox ID="Subject" runat="server" AllowCustomText="true" AutoPostBack="true" EmptyMessage="-Select Event-" DataTextField="Subject" DataValueField="Subject" /><br />
<asp:Label ID="lblEventDate" runat="server" Text="Date" />
<asp:Label ID="lblEventFrom" runat="server" Text="From" />
<asp:RequiredFieldValidator ID="dtFrom_Val" runat="server" ControlToValidate="dtFrom" ErrorMessage="Event From date is required" Text="*" />
<telerik:RadDateTimePicker ID="dtFrom" runat="server" AutoPostBack="true" />
<asp:RequiredFieldValidator ID="dtTo_Val" runat="server" ControlToValidate="dtTo" ErrorMessage="Event To date is required" Text="*" />
<telerik:RadDateTimePicker ID="dtTo" runat="server" /><br />
<asp:Label ID="lblEventDateChkMsg" runat="server" Text="Please check the event date:" />
<asp:Label ID="lblEventDateView" runat="server" /><br />
<asp:Label ID="lblNoEvent" runat="server" Text="No meeting because" />
<telerik:RadComboBox ID="cmbNoEventReason" runat="server" AutoPostBack="true" DataTextField="Description" DataValueField="Description" AppendDataBoundItems="true"><telerik:RadComboBoxItem Text="" Value="" /></telerik:RadComboBox><br />
<input type="hidden" id="ShowOverallTakeAttn" runat="server" />
<div id="OverallTakeAttn" runat="server">Choose an event to take attendance.</div>
<asp:Panel ID="PnlAA" runat="server">Additional counts
<asp:TextBox ID="AddnAtt1" runat="server" Columns="3" /> <asp:TextBox ID="AddnAtt2" runat="server" Columns="3" /> <asp:TextBox ID="AddnAtt3" runat="server" Columns="3" /> <asp:TextBox ID="AddnAtt4" runat="server" Columns="3" />
</asp:Panel>
<asp:Panel ID="PnlR" runat="server">
<h3><asp:Label ID="lblReg" runat="server" Text="Regulars" /></h3>
<span id="chkPreRBtns" runat="server">Pre: <asp:Button ID="chkPreR" runat="server" Text="Check All" OnClientClick="return tickAll('dgRegulars','Pre',true);" /> <asp:Button ID="unchkPreR" runat="server" Text="Uncheck All" OnClientClick="return tickAll('dgRegulars','Pre',false);" /></span>
<span id="chkPostRBtns" runat="server">Post: <asp:Button ID="chkPostR" runat="server" Text="Check All" OnClientClick="return tickAll('dgRegulars','Post',true);" /> <asp:Button ID="unchkPostR" runat="server" Text="Uncheck All" OnClientClick="return tickAll('dgRegulars','Post',false);" /></span>
<telerik:RadGrid ID="dgRegulars" runat="server"><Columns>
<telerik:GridTemplateColumn UniqueName="Pre1"><HeaderTemplate>Pre</HeaderTemplate><ItemTemplate><input type="hidden" id="txtPre" runat="server" value='<%# Eval("PreAtt") %>' /><asp:Image ID="imgPre" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Post1"><HeaderTemplate><asp:Label ID="Post1" runat="server" Text="Post" /></HeaderTemplate><ItemTemplate><input type="hidden" id="txtPost" runat="server" value='<%# Eval("PostAtt") %>' /><asp:Image ID="imgPost" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Name1"><ItemTemplate><input type="hidden" id="hdRoleID" runat="server" value='<%# Eval("RoleID") %>' /><%# Eval("DisplayName") %></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Pre2"><HeaderTemplate>Pre</HeaderTemplate><ItemTemplate><input type="hidden" id="txtPre2" runat="server" value='<%# Eval("PreAtt2") %>' /><asp:Image ID="imgPre2" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Post2"><HeaderTemplate><asp:Label ID="Post2" runat="server" Text="Post" /></HeaderTemplate><ItemTemplate><input type="hidden" id="txtPost2" runat="server" value='<%# Eval("PostAtt2") %>' /><asp:Image ID="imgPost2" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Name2"><ItemTemplate><input type="hidden" id="hdRoleID2" runat="server" value='<%# Eval("RoleID2") %>' /><%# Eval("DisplayName2") %></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Pre3"><HeaderTemplate>Pre</HeaderTemplate><ItemTemplate><input type="hidden" id="txtPre3" runat="server" value='<%# Eval("PreAtt3") %>' /><asp:Image ID="imgPre3" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Post3"><HeaderTemplate><asp:Label ID="Post3" runat="server" Text="Post" /></HeaderTemplate><ItemTemplate><input type="hidden" id="txtPost3" runat="server" value='<%# Eval("PostAtt3") %>' /><asp:Image ID="imgPost3" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Name3"><ItemTemplate><input type="hidden" id="hdRoleID3" runat="server" value='<%# Eval("RoleID3") %>' /><%# Eval("DisplayName3") %></ItemTemplate></telerik:GridTemplateColumn>
</Columns></telerik:RadGrid>
</asp:Panel>
<asp:Panel ID="PnlI" runat="server">
<h3><asp:Label ID="lblIG" runat="server" Text="Integration/Guests" /></h3>
<span id="chkPreIBtns" runat="server">Pre: <asp:Button ID="chkPreI" runat="server" Text="Check All" OnClientClick="return tickAll('dgIG','Pre',true);" /> <asp:Button ID="unchkPreI" runat="server" Text="Uncheck All" OnClientClick="return tickAll('dgIG','Pre',false);" /></span>
<span id="chkPostIBtns" runat="server">Post: <asp:Button ID="chkPostI" runat="server" Text="Check All" OnClientClick="return tickAll('dgIG','Post',true);" /> <asp:Button ID="unchkPostI" runat="server" Text="Uncheck All" OnClientClick="return tickAll('dgIG','Post',false);" /></span>
<asp:Label ID="lblAddMsg" runat="server" />
<igw:RedirectLinkButton ID="rlbtnIntegrationGuest" runat="server" Text="Add New Friend" />
<telerik:RadGrid ID="dgIGNew" runat="server"><Columns>
<telerik:GridTemplateColumn UniqueName="Pre"><HeaderTemplate>Pre</HeaderTemplate><ItemTemplate><input type="hidden" id="txtPre" runat="server" value='<%# Eval("PreAtt") %>' /><asp:Image ID="imgPre" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Post"><HeaderTemplate><asp:Label ID="Post" runat="server" Text="Post" /></HeaderTemplate><ItemTemplate><input type="hidden" id="txtPost" runat="server" value='<%# Eval("PostAtt") %>' /><asp:Image ID="imgPost" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Name" HeaderText="Name"><ItemTemplate><input type="hidden" id="hdRoleID" runat="server" value='<%# Eval("RoleID") %>' /><%# Eval("DisplayName") %></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="GuestType" HeaderText="Type"><ItemTemplate><telerik:RadComboBox ID="ddlGuestType" runat="server"><telerik:RadComboBoxItem Text="Integration" /><telerik:RadComboBoxItem Text="New Friend" /><telerik:RadComboBoxItem Text="Guest" /><telerik:RadComboBoxItem Text="Non Member" /><telerik:RadComboBoxItem Text="KIV" /></telerik:RadComboBox></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Salvation" HeaderText="Salvation"><ItemTemplate><input type="hidden" id="txtS" runat="server" value='<%# Eval("Salvation") %>' /><asp:Image ID="imgS" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Decision" HeaderText="Decision"><ItemTemplate><input type="hidden" id="txtD" runat="server" value='<%# Eval("Decision") %>' /><asp:Image ID="imgD" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Impression"><ItemTemplate><igw:RedirectLinkButton ID="rlbImp" runat="server" Text="Impression" /></ItemTemplate></telerik:GridTemplateColumn>
</Columns></telerik:RadGrid>
<telerik:RadGrid ID="dgIG" runat="server"><Columns>
<telerik:GridTemplateColumn UniqueName="Pre"><HeaderTemplate>Pre</HeaderTemplate><ItemTemplate><input type="hidden" id="txtPre" runat="server" value='<%# Eval("PreAtt") %>' /><asp:Image ID="imgPre" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Post"><HeaderTemplate><asp:Label ID="Post" runat="server" Text="Post" /></HeaderTemplate><ItemTemplate><input type="hidden" id="txtPost" runat="server" value='<%# Eval("PostAtt") %>' /><asp:Image ID="imgPost" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Name" HeaderText="Name"><ItemTemplate><input type="hidden" id="hdRoleID" runat="server" value='<%# Eval("RoleID") %>' /><%# Eval("DisplayName") %></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="GuestType" HeaderText="Type"><ItemTemplate><telerik:RadComboBox ID="ddlGuestType" runat="server"><telerik:RadComboBoxItem Text="Integration" /><telerik:RadComboBoxItem Text="New Friend" /><telerik:RadComboBoxItem Text="Guest" /><telerik:RadComboBoxItem Text="Non Member" /><telerik:RadComboBoxItem Text="KIV" /></telerik:RadComboBox></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Salvation" HeaderText="Salvation"><ItemTemplate><input type="hidden" id="txtS" runat="server" value='<%# Eval("Salvation") %>' /><asp:Image ID="imgS" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Decision" HeaderText="Decision"><ItemTemplate><input type="hidden" id="txtD" runat="server" value='<%# Eval("Decision") %>' /><asp:Image ID="imgD" runat="server" CssClass="att" onclick="tick(this)" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Impression"><ItemTemplate><igw:RedirectLinkButton ID="rlbImp" runat="server" Text="Impression" /></ItemTemplate></telerik:GridTemplateColumn>
</Columns></telerik:RadGrid>
</asp:Panel>
<asp:Label ID="lblRem" runat="server" Text="Remarks" />
<telerik:RadTextBox ID="txtRemarks" runat="server" TextMode="MultiLine" /><br />
<icl:SingleClickButton ID="btnSave" runat="server" Text="Save" />
<icl:SingleClickButton ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
</form>
</body>
</html>
