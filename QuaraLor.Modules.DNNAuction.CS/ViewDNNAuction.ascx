<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.ViewDNNAuction" %>
<asp:Label ID="Message" runat="server" Visible="false" />
<asp:Label ID="CategoryID" runat="server" Visible="false" />
<asp:Label ID="AuctionType" runat="server" Visible="false" />
<asp:Menu ID="Menu" runat="server" Orientation="Horizontal" RenderingMode="Table">
  <Items><asp:MenuItem Text="My Auction" Selectable="false" /></Items>
</asp:Menu>
<asp:Label ID="Navigation" runat="server" Visible="false" />
<div class="Search">
  <asp:TextBox ID="txtSearch" runat="server" />
  <asp:LinkButton ID="cmdGoPPC" runat="server" Text="Search" />
  <asp:Label ID="SearchCounter" runat="server" />
</div>
<asp:Panel ID="CategoriesPanel" runat="server" Visible="false">
  <asp:Menu ID="MenuCategory" runat="server" RenderingMode="Table" />
</asp:Panel>
<asp:Table ID="tabView" runat="server" Visible="false">
  <asp:TableRow>
    <asp:TableCell>
      <asp:Menu ID="MenuAAB" runat="server" Orientation="Horizontal" RenderingMode="Table" Visible="false">
        <Items>
          <asp:MenuItem Text="Auction" Value="Auction" />
          <asp:MenuItem Text="Buy Now" Value="Buy Now" />
        </Items>
      </asp:Menu>
    </asp:TableCell>
    <asp:TableCell>
      Sort by
      <asp:DropDownList ID="lstSort" runat="server" AutoPostBack="true">
        <asp:ListItem Value="0">Featured first</asp:ListItem>
        <asp:ListItem Value="1">Ending soonest</asp:ListItem>
        <asp:ListItem Value="2">Newly listed</asp:ListItem>
        <asp:ListItem Value="3">Highest price</asp:ListItem>
        <asp:ListItem Value="4">Lowest price</asp:ListItem>
        <asp:ListItem Value="5">Most bids</asp:ListItem>
        <asp:ListItem Value="6">Fewest bids</asp:ListItem>
      </asp:DropDownList>
    </asp:TableCell>
    <asp:TableCell>
      <asp:RadioButtonList ID="lstView" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
        <asp:ListItem Value="0" Selected="True">List</asp:ListItem>
        <asp:ListItem Value="1">Gallery</asp:ListItem>
      </asp:RadioButtonList>
    </asp:TableCell>
  </asp:TableRow>
</asp:Table>
<asp:Panel ID="SearchFoundPanel" runat="server" Visible="false">
  Items found: <asp:Label ID="TotalItems" runat="server" />
  <asp:DataGrid ID="DatagridPPC" runat="server" AutoGenerateColumns="false" FooterStyle-BackColor="#FFFFCC">
    <Columns>
      <asp:BoundColumn DataField="ItemID" HeaderText="Item" />
      <asp:BoundColumn DataField="Featured" Visible="false" />
      <asp:BoundColumn DataField="Gallery" Visible="false" />
      <asp:BoundColumn DataField="ItemURL" HeaderText="Picture" />
      <asp:TemplateColumn HeaderText="Title">
        <ItemTemplate><a href='<%# ItemInfoURL(Convert.ToInt32(Eval("ItemID"))) %>'><%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowTitle(Convert.ToString(Eval("ItemName")), Convert.ToBoolean(Eval("Bold"))) %></a></ItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Price">
        <ItemTemplate><%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowCurrentBid(Convert.ToDouble(Eval("CurrentBid")), Convert.ToDouble(Eval("BuyItNow"))) %></ItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Bids">
        <ItemTemplate><%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowBids(Convert.ToInt32(Eval("TotalBids")), Convert.ToDouble(Eval("BuyItNow"))) %></ItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Time Left">
        <ItemTemplate><%# new QuaraLor.Modules.DNNAuction.ItemsDB().Timeleft(Convert.ToDateTime(Eval("EndBid"))) %></ItemTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:DataList ID="DLGallery" runat="server" RepeatColumns="4" RepeatDirection="Horizontal">
    <ItemTemplate>
      <a href='<%# ItemInfoURL(Convert.ToInt32(Eval("ItemID"))) %>'><%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowThumb(Convert.ToString(Eval("ItemID")), Convert.ToString(Eval("ItemURL"))) %><br />
      <%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowTitle(Convert.ToString(Eval("ItemName")), Convert.ToBoolean(Eval("Bold"))) %></a><br />
      <%# new QuaraLor.Modules.DNNAuction.ShowItem().ShowCurrentBid(Convert.ToDouble(Eval("CurrentBid")), Convert.ToDouble(Eval("BuyItNow"))) %>
    </ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:Table ID="Table1" runat="server" />
