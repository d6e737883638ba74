<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.DNNAuctionMenu" %>
<asp:Label ID="Message" runat="server" />
<asp:TreeView ID="LinksTreeView" runat="server" OnTreeNodePopulate="PopulateNode" ExpandDepth="0">
  <Nodes><asp:TreeNode Text="Categories" PopulateOnDemand="true" SelectAction="Expand" /></Nodes>
</asp:TreeView>
<asp:Button ID="cmdDelete" runat="server" Text="Delete" Visible="false" />
