<%@ Page Language="VB" AutoEventWireup="false" Inherits="iEventAttendance.RegAckn_Hope_" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title></title></head>
<asp:Literal ID="headjs" runat="server" />
<body>
<form id="form1" runat="server">
<asp:Literal ID="lblregistrant" runat="server" />
<asp:Literal ID="lbleventtitle" runat="server" />
<asp:Label ID="lblregid1" runat="server" />
<asp:Label ID="lbldisplayname" runat="server" />
<asp:Label ID="lblcontact" runat="server" />
<asp:Label ID="lblnric" runat="server" />
<asp:Label ID="lblemail" runat="server" />
<asp:Label ID="lblpax" runat="server" />
<asp:Label ID="lblpayable1" runat="server" />
<asp:Literal ID="paydetailinfo" runat="server" />
<asp:Label ID="lblregid2" runat="server" />
<asp:Label ID="lblpaydate" runat="server" />
<asp:Label ID="lblpayable2" runat="server" />
<asp:Label ID="lblcountername" runat="server" />
<asp:Label ID="lblamtcollect" runat="server" />
</form>
</body>
</html>
