<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPBilling" %>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="Panel1" runat="server">
  <asp:DataGrid ID="DGWatching" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="User" SortExpression="Username"><ItemTemplate><a href='<%# EditUrl("UserID", Convert.ToString(Eval("UserID")), "AAPLedger") %>'><%# Eval("Username") %></a></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Name" SortExpression="LastName"><ItemTemplate><%# Eval("FirstName") %> <%# Eval("LastName") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Email" SortExpression="Email"><ItemTemplate><%# Eval("Email") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Balance" SortExpression="Balance"><ItemTemplate><%# string.Format("{0:N2}", Eval("Balance")) %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="cmdSend" runat="server" Text="Send" />
  <asp:CheckBox ID="chkBoxAll2" runat="server" Visible="false" /> <asp:Button ID="ClassAdDelete" runat="server" Visible="false" />
</asp:Panel>
