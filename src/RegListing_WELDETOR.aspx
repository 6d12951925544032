<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_WELDETOR" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

</form>
</body>
</html>
