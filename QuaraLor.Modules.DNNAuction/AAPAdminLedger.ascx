<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPAdminLedger" %>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="pnlList" runat="server">
  <asp:DataGrid ID="DGLedger" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Date" SortExpression="LedgerDate"><ItemTemplate><%# Eval("LedgerDate") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Reference" SortExpression="Reference"><ItemTemplate><%# Eval("Reference") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Debit" SortExpression="Debit"><ItemTemplate><%# string.Format("{0:N2}", Eval("Debit")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Credit" SortExpression="Credit"><ItemTemplate><%# string.Format("{0:N2}", Eval("Credit")) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Balance" SortExpression=""><ItemTemplate><%# string.Format("{0:N2}", getbalance(Convert.ToDouble(Eval("Debit")), Convert.ToDouble(Eval("Credit")))) %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="btnAdd" runat="server" Text="Add" />
</asp:Panel>
<asp:Panel ID="pnlEntry" runat="server" Visible="false">
  <asp:Label ID="Label1" runat="server" Text="Date" /> <asp:TextBox ID="txtDate" runat="server" /><br />
  <asp:Label ID="Label2" runat="server" Text="Reference" /> <asp:TextBox ID="txtReference" runat="server" /><br />
  <asp:Label ID="Label3" runat="server" Text="Credit" /> <asp:TextBox ID="txtAmount" runat="server" /><br />
  <asp:Button ID="btnUpdate" runat="server" Text="Update" />
</asp:Panel>
