<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPProcessAuction" %>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="Panel1" runat="server">
  <asp:DataGrid ID="DGWatching" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkID" runat="server" /><asp:Label ID="ID" runat="server" Visible="false" Text='<%# Eval("ItemID") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemName"><ItemTemplate><a href='<%# EditUrl("ItemID", Convert.ToString(Eval("ItemID")), "AAPItemInfo") %>'><%# Eval("ItemName") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Current Bid" SortExpression="CurrentBid"><ItemTemplate><%# string.Format("{0:N2}", Eval("CurrentBid")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Bids" SortExpression="TotalBids"><ItemTemplate><%# Eval("TotalBids") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Ended" SortExpression="EndBid"><ItemTemplate><%# Eval("EndBid") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="panelControl" runat="server">
    <asp:CheckBox ID="chkBoxAll2" runat="server" Text="Check all" AutoPostBack="true" />
    <asp:LinkButton ID="cmdProcessAuction" runat="server" Text="Process checked" /> | <asp:LinkButton ID="cmdDelete" runat="server" Text="Delete checked" /> | <asp:LinkButton ID="cmdCancel" runat="server" Text="Cancel" />
  </asp:Panel>
</asp:Panel>
