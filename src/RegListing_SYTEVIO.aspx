<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegListing_SYTEVIO" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
<form runat="server">

<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetEvtRegListing" data-row-actions="Pay,Cancel"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
