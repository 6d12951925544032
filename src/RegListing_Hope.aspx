<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_Hope" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<asp:Button ID="ExportCSV" runat="server" Text="Export CSV" />
<asp:Button ID="ExportRaw" runat="server" Text="Export raw data" />
<asp:Button ID="Refresh" runat="server" Text="Refresh" />
<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetEvtRegListing" data-row-actions="Pay,Cancel"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
