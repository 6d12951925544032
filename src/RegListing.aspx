<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing" %>
<!DOCTYPE html>
<html>
<body>
<form id="Form1" runat="server">
<asp:Button ID="ExportCSV" runat="server" />
<asp:Button ID="Refresh" runat="server" />
</form>
</body>
</html>
