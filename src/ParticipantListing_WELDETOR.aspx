<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ParticipantListing_WELDETOR" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

</form>
</body>
</html>
