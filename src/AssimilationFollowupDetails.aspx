<%@ Page Language="VB" AutoEventWireup="false" EnableEventValidation="false" Inherits="iEventAttendance.AssimilationFollowupDetails" %>
<!DOCTYPE html>
<html>
<head><title>Follow-up log</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<h2>Follow-up of <asp:Label ID="lblName" runat="server" /></h2>
<div id="divMsgs" runat="server"><asp:Label ID="Label1" runat="server" ForeColor="Red" /><asp:Label ID="Label2" runat="server" /></div>
<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<telerik:RadGrid ID="RadGrid1" runat="server" DataKeyNames="ContactFollowupID">
<Columns>
<telerik:GridBoundColumn UniqueName="ContactDate" HeaderText="Date" DataField="ContactDate" DataFormatString="{0:d MMM yyyy}" />
<telerik:GridBoundColumn UniqueName="Type" HeaderText="Type" DataField="FollowupType" />
<telerik:GridBoundColumn UniqueName="DisplayName" HeaderText="By" DataField="DisplayName" />
<telerik:GridBoundColumn UniqueName="Message" HeaderText="Details" DataField="Message" />
<telerik:GridEditCommandColumn UniqueName="Edit" />
<telerik:GridButtonColumn UniqueName="Delete" CommandName="Delete" Text="Delete" ConfirmText="Delete this follow-up?" />
<telerik:GridTemplateColumn UniqueName="Add"><HeaderTemplate><asp:LinkButton ID="lnkAdd" runat="server" CommandName="InitInsert" Text="Add follow-up" CausesValidation="false" /></HeaderTemplate></telerik:GridTemplateColumn>
</Columns>
<FormTemplate>
Date <telerik:RadDatePicker ID="dtContactDate" runat="server" DbSelectedDate='<%# If(Container.DataItem Is Nothing, Nothing, DataBinder.Eval(Container.DataItem, "ContactDate")) %>' />
<br />By <asp:RadioButton ID="rbCounsellor" runat="server" GroupName="By" /> <asp:RadioButton ID="rbFollowup" runat="server" GroupName="By" /> <asp:RadioButton ID="rbOther" runat="server" GroupName="By" Text="Other:" />
<ict:iContactPickerACTB ID="actbFollowupBy" runat="server" RoleID='<%# If(Container.DataItem Is Nothing, 0, DataBinder.Eval(Container.DataItem, "RoleID")) %>' />
<br />Details <asp:TextBox ID="txtDetails" runat="server" TextMode="MultiLine" Text='<%# If(Container.DataItem Is Nothing, "", DataBinder.Eval(Container.DataItem, "Message")) %>' />
<br /><asp:Button ID="btnUpdate" runat="server" Text="Save" CommandName='<%# If(TypeOf Container Is Telerik.Web.UI.GridEditFormInsertItem, "PerformInsert", "Update") %>' />
<asp:Button ID="btnCancel" runat="server" Text="Cancel" CommandName="Cancel" CausesValidation="false" />
</FormTemplate>
</telerik:RadGrid>
</form>
</body>
</html>
