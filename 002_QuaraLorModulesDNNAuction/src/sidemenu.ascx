<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.SideMenu" %>
<asp:Label ID="Message" runat="server" />
<asp:TreeView ID="LinksTreeView" runat="server" OnTreeNodePopulate="PopulateNode">
  <Nodes>
    <asp:TreeNode Text="Auction" PopulateOnDemand="true" SelectAction="Expand" />
    <asp:TreeNode Text="Buy Now" PopulateOnDemand="true" SelectAction="Expand" />
  </Nodes>
</asp:TreeView>
<asp:Button ID="cmdDelete" runat="server" Text="Delete" Visible="false" />
