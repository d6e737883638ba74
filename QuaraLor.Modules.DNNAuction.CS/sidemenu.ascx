<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.SideMenu" %>
<asp:Label ID="Message" runat="server" />
<asp:TreeView ID="LinksTreeView" runat="server" OnTreeNodePopulate="PopulateNode" PopulateNodesFromClient="false">
  <Nodes>
    <asp:TreeNode Text="Auction" PopulateOnDemand="true" SelectAction="SelectExpand" />
    <asp:TreeNode Text="Buy Now" PopulateOnDemand="true" SelectAction="SelectExpand" />
  </Nodes>
</asp:TreeView>
<asp:Button ID="cmdDelete" runat="server" Text="Delete" Visible="false" />
