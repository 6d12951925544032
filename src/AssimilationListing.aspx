<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationListing" %>
<!DOCTYPE html>
<html>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<igw:RedirectLinkButton ID="rlbtnNewAssimilation" runat="server" />
<asp:Label ID="lblTitle" runat="server" />
<act:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />
<asp:DropDownList ID="Status" runat="server" />
<asp:DropDownList ID="Decision" runat="server" />
<asp:DropDownList ID="Category" runat="server" />
<asp:TextBox ID="EntryPoint" runat="server" />
<telerik:RadDatePicker ID="dteFrom" runat="server" />
<telerik:RadDatePicker ID="dteTo" runat="server" />
<asp:RadioButtonList ID="rblOrderBy" runat="server" />
<icl:SingleClickButton ID="btnSearch" runat="server" />
<asp:Button ID="btnExportXLS" runat="server" />
<fp:FpSpread ID="fpsItemDetails" runat="server" />
<input type="hidden" id="hRefresh" runat="server" />
</form>
</body>
</html>
