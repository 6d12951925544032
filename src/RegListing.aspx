<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing" %>
<!DOCTYPE html>
<html>
<body>
<form id="Form1" runat="server">
<asp:Button ID="ExportCSV" runat="server" Text="Export CSV" />
<asp:Button ID="Refresh" runat="server" Text="Refresh" />
<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetEvtRegListing" data-row-actions="Pay,Cancel"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
