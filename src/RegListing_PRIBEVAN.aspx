<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_PRIBEVAN" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

</form>
</body>
</html>
