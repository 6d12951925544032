<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_Hope" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<asp:Button ID="ExportCSV" runat="server" />
<asp:Button ID="ExportRaw" runat="server" />
<asp:Button ID="Refresh" runat="server" />
</form>
</body>
</html>
