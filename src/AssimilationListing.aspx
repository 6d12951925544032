<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationListing" %>
<!DOCTYPE html>
<html>
<head><title>Follow-up list</title>
<script type="text/javascript">
// Editing a cell of the list: a double click makes it editable; leaving it sends the new value to
// AssimilationListingHandler.ashx and, once saved, the page reloads the list through hRefresh.
function asmEdit(cell) {
    var row = cell.parentNode, r = Array.prototype.indexOf.call(row.parentNode.children, row) - 1, c = cell.cellIndex;
    if (r < 0 || typeof dbCols === 'undefined') return;
    var old = cell.textContent;
    cell.contentEditable = true; cell.focus();
    cell.onblur = function () {
        cell.contentEditable = false; cell.onblur = null;
        if (cell.textContent == old) return;
        var req = new XMLHttpRequest();
        req.open('GET', 'AssimilationListingHandler.ashx?FN=' + encodeURIComponent(dbCols[c]) + '&FD=' + encodeURIComponent(cell.textContent) + '&AsmID=' + dbKeys[r]);
        req.onload = function () {
            var reply = JSON.parse(req.responseText);
            if (reply.ResultCode != 0) { alert(reply.ResultMsg); cell.textContent = old; return; }
            document.getElementById('hRefresh').value = '1';
            __doPostBack('fpsItemDetails', '');
        };
        req.send();
    };
}
function ajaxError(msg) { alert(msg); }
window.addEventListener('load', function () {
    var t = document.getElementById('fpsItemDetails');
    if (t) t.addEventListener('dblclick', function (e) { if (e.target.tagName == 'TD') asmEdit(e.target); });
});
</script>
</head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<act:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />
<h2><asp:Label ID="lblTitle" runat="server" Text="Follow-up of new people" /></h2>
<igw:RedirectLinkButton ID="rlbtnNewAssimilation" runat="server" Text="New follow-up" URL="AssimilationForm.aspx" />
<br />Status <asp:DropDownList ID="Status" runat="server" PGLookup="Asm.Status"><asp:ListItem Value="">Open and in process</asp:ListItem></asp:DropDownList>
Decision <asp:DropDownList ID="Decision" runat="server" PGLookup="Asm.Decision"><asp:ListItem Value="">-All-</asp:ListItem></asp:DropDownList>
Category <asp:DropDownList ID="Category" runat="server" PGLookup="Asm.Category"><asp:ListItem Value="">-All-</asp:ListItem></asp:DropDownList>
Entry point <asp:TextBox ID="EntryPoint" runat="server" />
<br />Entry date from <telerik:RadDatePicker ID="dteFrom" runat="server" /> to <telerik:RadDatePicker ID="dteTo" runat="server" />
<asp:RadioButtonList ID="rblOrderBy" runat="server" AutoPostBack="true" RepeatDirection="Horizontal"><asp:ListItem Value="EntryDate DESC" Selected="True">Latest first</asp:ListItem><asp:ListItem Value="DisplayName">Name</asp:ListItem><asp:ListItem Value="Status, EntryDate DESC">Status</asp:ListItem></asp:RadioButtonList>
<icl:SingleClickButton ID="btnSearch" runat="server" Text="Search" />
<asp:Button ID="btnExportXLS" runat="server" Text="Export to Excel" />
<fp:FpSpread ID="fpsItemDetails" runat="server" />
<input type="hidden" id="hRefresh" runat="server" />
</form>
</body>
</html>
