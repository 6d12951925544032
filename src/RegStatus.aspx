<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegStatus" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form runat="server">

</form>
</body>
</html>
