<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegStatusCheck" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<asp:Literal ID="headjs" runat="server" />
</form>
</body>
</html>
