<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.AssimilationDetail1" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<icl:SkinResource ID="sr1" runat="server" />
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Assimilation report" />
<asp:Label ID="Label2" runat="server" Text="Location" />
<div id="ddlLocation" runat="server"></div>
<asp:TextBox ID="txtLocation" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Category" />
<asp:DropDownList ID="ddlCategory" runat="server" DataTextField="Category" DataValueField="Category" />
<asp:Label ID="Label8" runat="server" Text="Status" />
<asp:DropDownList ID="ddlStatus" runat="server" DataTextField="Status" DataValueField="Status" />
<asp:Label ID="Label7" runat="server" Text="Entry point" />
<asp:DropDownList ID="ddlEntryPoint" runat="server" DataTextField="EntryPoint" DataValueField="EntryPoint" />
<asp:Label ID="Label4" runat="server" Text="Gender" />
<asp:DropDownList ID="ddlSex" runat="server" DataTextField="Gender" DataValueField="Gender" />
<asp:Label ID="Label5" runat="server" Text="Age from" />
<asp:TextBox ID="txtAgeFrom" runat="server" />
<asp:Label ID="Label6" runat="server" Text="Age to" />
<asp:TextBox ID="txtAgeTo" runat="server" />
<asp:Button ID="btnGen" runat="server" Text="Generate report" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="txtAgeFrom" ValidationExpression="\d*" ErrorMessage="Age from must be a number" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="txtAgeTo" ValidationExpression="\d*" ErrorMessage="Age to must be a number" />
<asp:CompareValidator ID="compval" runat="server" ControlToValidate="txtAgeTo" ControlToCompare="txtAgeFrom" Operator="GreaterThanEqual" Type="Integer" ErrorMessage="Age to must not be less than age from" />
<input type="hidden" id="RID" runat="server" value="assimilationDetail" />
<iframe id="rptframe" runat="server" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
