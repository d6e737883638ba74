<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPAllBuying" %>
<asp:Menu ID="Menu" runat="server" Orientation="Horizontal"><Items><asp:MenuItem Text="My Auction" Selectable="false" /></Items></asp:Menu>
<h3><asp:Label ID="Title" runat="server" /></h3>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="Panel0" runat="server" Visible="false">
  <asp:DataGrid ID="DGWatching" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkID" runat="server" /><asp:Label ID="ID" runat="server" Visible="false" Text='<%# Eval("WatchListID") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemName"><ItemTemplate><a href='<%# EditUrl("ItemID", Convert.ToString(Eval("ItemID")), "AAPItemInfo") %>'><%# Eval("ItemName") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Seller" SortExpression="UserName"><ItemTemplate><%# Eval("UserName") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Current Bid" SortExpression="CurrentBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("CurrentBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Bids" SortExpression="TotalBids"><ItemTemplate><%# Eval("TotalBids") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Time Left" SortExpression="EndBid"><ItemTemplate><%# Timeleft(Convert.ToDateTime(Eval("EndBid"))) %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:CheckBox ID="chkBoxAll2" runat="server" Text="Check all" AutoPostBack="true" /> <asp:Button ID="ClassAdDelete" runat="server" Text="Remove checked" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server" Visible="false">
  <asp:DataGrid ID="DGBidding" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemName"><ItemTemplate><a href='<%# EditUrl("ItemID", Convert.ToString(Eval("ItemID")), "AAPItemInfo") %>'><%# Eval("ItemName") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Current Bid" SortExpression="CurrentBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("CurrentBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Your Max Bid" SortExpression="ProxyBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("ProxyBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Bids" SortExpression="TotalBids"><ItemTemplate><%# Eval("TotalBids") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Time Left" SortExpression="EndBid"><ItemTemplate><%# Timeleft(Convert.ToDateTime(Eval("EndBid"))) %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</asp:Panel>
<asp:Panel ID="Panel2" runat="server" Visible="false">
  <asp:DataGrid ID="DGItemsWon" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemName"><ItemTemplate><a href='<%# EditUrl("ItemID", Convert.ToString(Eval("ItemID")), "AAPItemInfo") %>'><%# Eval("ItemName") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Price" SortExpression="Bid"><ItemTemplate><%# string.Format("{0:N2}", Eval("Bid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Ended" SortExpression="EndBid"><ItemTemplate><%# Eval("EndBid") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</asp:Panel>
<asp:Panel ID="Panel3" runat="server" Visible="false">
  <asp:DataGrid ID="DGItemsDidnotWin" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemName"><ItemTemplate><a href='<%# EditUrl("ItemID", Convert.ToString(Eval("ItemID")), "AAPItemInfo") %>'><%# Eval("ItemName") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Current Bid" SortExpression="CurrentBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("CurrentBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Your Max Bid" SortExpression="ProxyBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("ProxyBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Ended" SortExpression="EndBid"><ItemTemplate><%# Eval("EndBid") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</asp:Panel>
<asp:LinkButton ID="cmdReturn" runat="server" Text="Return" />
