<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ParticipantListing_WELDETOR" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetParticipantListing" data-row-actions="Edit"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
