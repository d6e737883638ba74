<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.Featured" %>
<asp:Label ID="m" runat="server" />
<asp:DataList ID="DLItems" runat="server">
  <ItemTemplate>
    <a href='<%# ItemInfoURL(Convert.ToInt32(Eval("ItemID"))) %>'><%# ShowThumb(Convert.ToString(Eval("ItemID")), Convert.ToString(Eval("ItemURL"))) %><br /><%# Eval("ItemName") %></a>
  </ItemTemplate>
</asp:DataList>
