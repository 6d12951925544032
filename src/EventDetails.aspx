<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.EventDetails" %>
<!DOCTYPE html>
<html>
<head><title>Event details</title></head>
<body>
<script runat="server">
    ' A column of the first row of T, "" until T is loaded.
    Function Col(ByVal T As DataTable, ByVal Column As String) As String
        If T Is Nothing OrElse T.Rows.Count = 0 Then Return ""
        Return NZStr(T.Rows(0)(Column))
    End Function
</script>
<form id="EventDetailsForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<table>
<tr><td><asp:Label ID="lbltevent" runat="server" Text="Event" /></td><td><asp:Label ID="lblevent" runat="server" Text='<%# Col(Tbl2, "GroupName") %>' /></td></tr>
<tr><td><asp:Label ID="lbltdesc" runat="server" Text="Description" /></td><td><asp:Label ID="lbldesc" runat="server" Text='<%# Col(Tbl, "LongDesc") %>' /></td></tr>
<tr><td><asp:Label ID="lbltdetailurl" runat="server" Text="More details" /></td><td><asp:Label ID="lbldetailurl" runat="server" Text='<%# Col(Tbl, "MoreDetailURL") %>' /></td></tr>
<tr><td><asp:Label ID="lbltregclosing" runat="server" Text="Registration closes" /></td><td><asp:Label ID="lblregclosing" runat="server" Text='<%# Col(Tbl, "RegCloseDate") %>' /></td></tr>
</table>
<asp:Button ID="btnsignup" runat="server" Text="Sign up" UseSubmitBehavior="false" OnClientClick="location.href = 'EventSignup.aspx?GID=' + new URLSearchParams(location.search).get('GroupID'); return false;" />
</form>
</body>
</html>
