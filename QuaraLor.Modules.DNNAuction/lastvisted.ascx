<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.LastVisited" %>
<asp:Table ID="table1" runat="server">
  <asp:TableRow>
    <asp:TableCell><asp:ImageButton ID="btnPrev" runat="server" AlternateText="Previous" Visible="false" /></asp:TableCell>
    <asp:TableCell><asp:ImageButton ID="ImageTop" runat="server" AlternateText="Item" Visible="false" /></asp:TableCell>
    <asp:TableCell><asp:ImageButton ID="btnNext" runat="server" AlternateText="Next" Visible="false" /></asp:TableCell>
  </asp:TableRow>
</asp:Table>
Item <asp:Label ID="ItemID" runat="server" /> (<asp:Label ID="Counter" runat="server" /> of <asp:Label ID="LastCount" runat="server" />)
<asp:Label ID="Title" runat="server" /> <asp:Label ID="CurrentBid" runat="server" />
