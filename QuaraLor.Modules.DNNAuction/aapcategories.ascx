<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPCategories" %>
<asp:Label ID="Navigation" runat="server" /><br />
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:DataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateColumn HeaderText="Delete"><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><asp:Label ID="CategoryID" runat="server" Visible="false" Text='<%# Eval("CategoryID") %>' /></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Category"><ItemTemplate><a href='<%# NavigateURLCategory(Convert.ToString(Eval("CategoryID"))) %>'><%# Eval("CategoryName") %></a></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Sub-categories"><ItemTemplate><a href='<%# EditUrl("CategoryID", Convert.ToString(Eval("CategoryID")), "AAPCategories") %>'>Sub-categories</a></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Edit"><ItemTemplate><a href='<%# EditUrl("CategoryID", Convert.ToString(Eval("CategoryID"))) %>'>Edit</a></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ItemCtr" HeaderText="Items" />
  </Columns>
</asp:DataGrid>
<asp:Button ID="AddCategory" runat="server" Text="Add" />
<asp:Button ID="DeleteCategory" runat="server" Text="Delete checked" />
<asp:Button ID="Recompute" runat="server" Text="Recompute" Visible="false" />
<asp:Button ID="cmdDelete" runat="server" Text="Delete" Visible="false" />
