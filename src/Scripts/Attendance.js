// Attendance pages: each tick image follows the hidden field just before it, '0' for absent and 'P' for present.
function attShow(img) { var h = img.previousElementSibling; img.alt = (h.value && h.value != '0') ? '[x]' : '[ ]'; }
function tick(img) { var h = img.previousElementSibling; h.value = (h.value && h.value != '0') ? '0' : 'P'; attShow(img); }
// The Check All / Uncheck All buttons: every tickable Pre or Post field of a grid.
function tickAll(gridId, kind, on) {
    document.querySelectorAll('#' + gridId + ' input[id*="_txt' + kind + '"]').forEach(function (h) {
        var img = h.nextElementSibling;
        if (img && img.onclick) { h.value = on ? 'P' : '0'; attShow(img); }
    });
    return false;
}
// Called by the impression card pop-up once it has saved a new friend: the page adds that person.
function LoadIntegrationGuest(RoleID) { __doPostBack('', '_LoadIntegrationGuest:' + RoleID); }
window.addEventListener('load', function () { document.querySelectorAll('img.att').forEach(attShow); });
