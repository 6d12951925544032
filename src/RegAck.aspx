<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegAck" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="headjs" runat="server" />
<body>
<form id="form1" runat="server">
<asp:Literal ID="mainfirstname1" runat="server" />
<asp:Literal ID="eventname1" runat="server" />
<asp:Literal ID="eventname3" runat="server" />
<asp:Literal ID="regid2" runat="server" />
<asp:Literal ID="amtpayable2" runat="server" />
<asp:Literal ID="lblpaidup" runat="server" />
<asp:Literal ID="lblremainder" runat="server" />
<asp:Literal ID="paydetailinfo" runat="server" />
<asp:Literal ID="regid1" runat="server" />
<asp:Literal ID="mainfirstname2" runat="server" />
<asp:Literal ID="maincontactno1" runat="server" />
<asp:Literal ID="regpax" runat="server" />
<asp:Literal ID="adultpax" runat="server" />
<asp:Literal ID="childpax" runat="server" />
<asp:Literal ID="amtpayable1" runat="server" />
<div id="registrantLbl" runat="server"></div>
<asp:Literal ID="groupinglist" runat="server" />
<asp:Literal ID="eventname2" runat="server" />
<asp:Literal ID="grptxtred" runat="server" />
</form>
</body>
</html>
