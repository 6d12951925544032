<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ParticipantListing_PRIBEVAN" %>
<!DOCTYPE html>
<html>
<body>
<form id="Form1" runat="server">
<asp:Button ID="GroupingReport" runat="server" />
<asp:Button ID="PaidGroupingReport" runat="server" />
<asp:Button ID="UPaidGroupingReport" runat="server" />
</form>
</body>
</html>
