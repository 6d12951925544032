<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.PrintHTML" %>
<!DOCTYPE html>
<html>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
