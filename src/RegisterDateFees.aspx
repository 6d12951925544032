<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegisterDateFees" %>
<!DOCTYPE html>
<html>
<head><title>Registration dates and fees</title></head>
<body>
<script runat="server">
    ' The header's value of a column: the first row's, as the page shows one set of dates for all roles.
    Function Head(ByVal Column As String) As Object
        If TblHeader Is Nothing OrElse TblHeader.Rows.Count = 0 OrElse IsDBNull(TblHeader.Rows(0)(Column)) Then Return ""
        Dim Value As Object = TblHeader.Rows(0)(Column)
        Return If(TypeOf Value Is Date, Strings.Format(Value, "d MMM yyyy"), Value)
    End Function
</script>
<form id="RegisterDateFeesForm" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:GridView ID="dgRegDateFees" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Role" SortExpression="RoleName">
<ItemTemplate><asp:Label ID="RoleName" runat="server" Text='<%# Eval("RoleName") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField>
<HeaderTemplate>Date <asp:TextBox ID="RegDate1" runat="server" Text='<%# Head("RegDate1") %>' /><br />Title <asp:TextBox ID="RegTitle1" runat="server" Text='<%# Head("RegTitle1") %>' /></HeaderTemplate>
<ItemTemplate><asp:TextBox ID="RegFees1" runat="server" Text='<%# Eval("RegFees1") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField>
<HeaderTemplate>Date <asp:TextBox ID="RegDate2" runat="server" Text='<%# Head("RegDate2") %>' /><br />Title <asp:TextBox ID="RegTitle2" runat="server" Text='<%# Head("RegTitle2") %>' /></HeaderTemplate>
<ItemTemplate><asp:TextBox ID="RegFees2" runat="server" Text='<%# Eval("RegFees2") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField>
<HeaderTemplate>Date <asp:TextBox ID="RegDate3" runat="server" Text='<%# Head("RegDate3") %>' /><br />Title <asp:TextBox ID="RegTitle3" runat="server" Text='<%# Head("RegTitle3") %>' /></HeaderTemplate>
<ItemTemplate><asp:TextBox ID="RegFees3" runat="server" Text='<%# Eval("RegFees3") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField>
<HeaderTemplate>Date <asp:TextBox ID="RegDate4" runat="server" Text='<%# Head("RegDate4") %>' /><br />Title <asp:TextBox ID="RegTitle4" runat="server" Text='<%# Head("RegTitle4") %>' /></HeaderTemplate>
<ItemTemplate><asp:TextBox ID="RegFees4" runat="server" Text='<%# Eval("RegFees4") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField HeaderText="Sign-up description">
<ItemTemplate><asp:TextBox ID="SignupDesc" runat="server" Text='<%# Eval("SignupDesc") %>' /></ItemTemplate>
</asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btnRegister" runat="server" Text="Save" />
<asp:Label ID="lblErr" runat="server" ForeColor="Red" />
</form>
</body>
</html>
