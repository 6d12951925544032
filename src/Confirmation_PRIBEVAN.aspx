<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.Confirmation_PRIBEVAN" %>
<!DOCTYPE html>
<html>
<asp:Literal ID="eventname0" runat="server" />
<body>
<form id="form1" runat="server">
<asp:Literal ID="mainfirstname1" runat="server" />
<asp:Literal ID="eventname1" runat="server" />
<asp:Literal ID="eventname3" runat="server" />
<asp:Literal ID="regid2" runat="server" />
<asp:Literal ID="amtpayable2" runat="server" />
<asp:Literal ID="regid1" runat="server" />
<asp:Literal ID="mainfirstname2" runat="server" />
<asp:Literal ID="maincontactno1" runat="server" />
<div id="groupindDiv" runat="server"></div>
<asp:Literal ID="adultpax" runat="server" />
<asp:Literal ID="nwapax" runat="server" />
<asp:Literal ID="childpax" runat="server" />
<asp:Literal ID="infantpax" runat="server" />
<asp:Literal ID="youthpax" runat="server" />
<asp:Literal ID="grppax" runat="server" />
<asp:Literal ID="amtpayable1" runat="server" />
<div id="registrantLbl" runat="server"></div>
<asp:Literal ID="groupinglist" runat="server" />
<asp:Literal ID="timing" runat="server" />
<asp:Literal ID="chequeTo" runat="server" />
<asp:Literal ID="eventname2" runat="server" />
<asp:Literal ID="grptxtred" runat="server" />
</form>
</body>
</html>
