<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationDetail1" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<div id="ddlLocation" runat="server"></div>
<asp:TextBox ID="txtLocation" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:DropDownList ID="ddlCategory" runat="server" />
<asp:Label ID="Label8" runat="server" />
<asp:DropDownList ID="ddlStatus" runat="server" />
<asp:Label ID="Label7" runat="server" />
<asp:DropDownList ID="ddlEntryPoint" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:DropDownList ID="ddlSex" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:TextBox ID="txtAgeFrom" runat="server" />
<asp:Label ID="Label6" runat="server" />
<asp:TextBox ID="txtAgeTo" runat="server" />
<asp:Button ID="btnGen" runat="server" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<asp:CompareValidator ID="compval" runat="server" ControlToValidate="TODO" ErrorMessage="TODO" />
<input type="hidden" id="RID" runat="server" />
<iframe id="rptframe" runat="server"></iframe>
</form>
</body>
</html>
