// Tabs, the duplicate overlay, and the return to the attendance page that opened this card.
function showTab(n) { document.getElementById("hSTabLink").value = n; var a = document.getElementById("divaboutYou"), s = document.getElementById("divtodayService"); if (a) a.style.display = n == 0 ? "" : "none"; if (s) s.style.display = n == 1 ? "" : "none"; return false; }
function refreshParent(RoleID) { if (window.opener && !window.opener.closed && window.opener.LoadIntegrationGuest) window.opener.LoadIntegrationGuest(RoleID); }
window.addEventListener("load", function () { var d = document.getElementById("hdDuplicates"); var on = d && d.value == "1"; ["blanket", "popUpDiv"].forEach(function (id) { var e = document.getElementById(id); if (e) e.style.display = on ? "" : "none"; }); });
