<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AttendanceHistory2" %>
<!DOCTYPE html>
<html>
<head><title>Attendance history</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadFormDecorator ID="RadFormDecorator1" runat="server" />
<asp:Panel ID="pnSearch" runat="server">
Event <telerik:RadTextBox ID="txtEventName" runat="server" />
From <telerik:RadDatePicker ID="dteFrom" runat="server" />
To <telerik:RadDatePicker ID="dteTo" runat="server" />
<icl:SingleClickButton ID="btnSearch" runat="server" Text="Search" />
</asp:Panel>
<igw:RedirectLinkButton ID="rlbtnNewAttendance" runat="server" Text="New attendance" />
<telerik:RadGrid ID="dgAttendanceHistory" runat="server" AllowPaging="true" PageSize="10"><Columns>
<telerik:GridBoundColumn UniqueName="FromDate" HeaderText="Date" DataField="FromDate" DataFormatString="{0:d MMM yyyy HH:mm}" />
<telerik:GridBoundColumn UniqueName="EventName" HeaderText="Event" DataField="EventName" />
<telerik:GridTemplateColumn UniqueName="Regular" HeaderText="Regulars"><ItemTemplate><asp:Label ID="lblRegular" runat="server" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Integration" HeaderText="Integration"><ItemTemplate><asp:Label ID="lblIntegration" runat="server" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="NewFriend" HeaderText="New Friends"><ItemTemplate><asp:Label ID="lblNewFriend" runat="server" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Guest" HeaderText="Guests"><ItemTemplate><asp:Label ID="lblGuest" runat="server" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridTemplateColumn UniqueName="Total" HeaderText="Total"><ItemTemplate><asp:Label ID="lblTotal" runat="server" /></ItemTemplate></telerik:GridTemplateColumn>
<telerik:GridBoundColumn UniqueName="Salvation" HeaderText="Salvation" DataField="Salvation" />
<telerik:GridBoundColumn UniqueName="Decision" HeaderText="Decision" DataField="Decision" />
<telerik:GridTemplateColumn UniqueName="Actions"><ItemTemplate><igw:RedirectLinkButton ID="rlbtnView" runat="server" Text="View" /> <igw:RedirectLinkButton ID="rlbtnUpdate" runat="server" Text="Update" /> <icl:ConfirmationLinkButton ID="lbnDelete" runat="server" Text="Delete" CommandName="Delete" CommandArgument='<%# Eval("ContactID") %>' ConfirmationMessage="Delete this attendance record?" /></ItemTemplate></telerik:GridTemplateColumn>
</Columns></telerik:RadGrid>
</form>
</body>
</html>
