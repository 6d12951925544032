<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.ParticipantListing_PRIBEVAN" %>
<!DOCTYPE html>
<html>
<body>
<form id="Form1" runat="server">
<asp:Button ID="GroupingReport" runat="server" Text="Grouping report" />
<asp:Button ID="PaidGroupingReport" runat="server" Text="Paid grouping report" />
<asp:Button ID="UPaidGroupingReport" runat="server" Text="Unpaid grouping report" />
<p>Search: <input type="text" id="listSearch" /> <button type="button" onclick="listingShow(document.getElementById('list'))">Search</button></p>
<div id="list" data-action="GetParticipantListing" data-row-actions="Edit"></div>
<script src="Scripts/Json.js"></script>
<script src="Scripts/Listing.js"></script>
</form>
</body>
</html>
