<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_SOLNEZO" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<asp:Button ID="ExportCSV" runat="server" />
<asp:Button ID="Refresh" runat="server" />
</form>
</body>
</html>
