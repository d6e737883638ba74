<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.Settings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr><td><dnn:LabelControl ID="plHighLightFee" runat="server" Text="Highlight Fee" /></td>
      <td><asp:TextBox ID="txtHighLightFee" runat="server" />
          <asp:CompareValidator ID="valHLFee" runat="server" ControlToValidate="txtHighLightFee" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" /></td></tr>
  <tr><td><dnn:LabelControl ID="Label1" runat="server" Text="Bold Fee" /></td>
      <td><asp:TextBox ID="txtBoldFee" runat="server" />
          <asp:CompareValidator ID="Comparevalidator1" runat="server" ControlToValidate="txtBoldFee" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" /></td></tr>
  <tr><td><dnn:LabelControl ID="Label2" runat="server" Text="Gallery Fee" /></td>
      <td><asp:TextBox ID="txtGalleryFee" runat="server" />
          <asp:CompareValidator ID="Comparevalidator2" runat="server" ControlToValidate="txtGalleryFee" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" /></td></tr>
  <tr><td><dnn:LabelControl ID="Label3" runat="server" Text="Listing Fee" /></td>
      <td><asp:TextBox ID="txtListingFee" runat="server" />
          <asp:CompareValidator ID="Comparevalidator3" runat="server" ControlToValidate="txtListingFee" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" /></td></tr>
  <tr><td><dnn:LabelControl ID="Label4" runat="server" Text="Winning Bid %" /></td>
      <td><asp:TextBox ID="txtWinningBidPer" runat="server" />
          <asp:CompareValidator ID="Comparevalidator4" runat="server" ControlToValidate="txtWinningBidPer" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" /></td></tr>
  <tr><td>Licensed To</td><td><asp:TextBox ID="txtLicensedTo" runat="server" /></td></tr>
  <tr><td>License Key</td><td><asp:TextBox ID="txtLicenseKey" runat="server" /></td></tr>
</table>
