<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ParticipantListing_Hope" %>
<!DOCTYPE html>
<html>
<body>
<form id="Form1" runat="server">
<asp:Button ID="ExportCSV" runat="server" Text="Export CSV" />
<asp:Button ID="Refresh" runat="server" Text="Refresh" />
<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetParticipantListing" data-row-actions="Edit"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
