<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPCategoryAddEdit" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Label ID="Navigation" runat="server" /><br />
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="Categoryinfo" runat="server">
  <dnn:LabelControl ID="plCategoryParent" runat="server" Text="Parent category" />
  <asp:Label ID="CategoryParent" runat="server" />
  <asp:Panel ID="SubCategoryPanel" runat="server">
    <asp:DropDownList ID="SubCategory" runat="server" AutoPostBack="true" DataTextField="CategoryName" DataValueField="CategoryID" OnSelectedIndexChanged="Index_Changed" CausesValidation="false" />
    <asp:ImageButton ID="Imagebutton1" runat="server" Visible="false" CausesValidation="false" />
  </asp:Panel>
  <dnn:LabelControl ID="plCategoryName" runat="server" Text="Name" />
  <asp:TextBox ID="CategoryName" runat="server" />
  <asp:RequiredFieldValidator ID="Requiredfieldvalidator2" runat="server" ControlToValidate="CategoryName" ErrorMessage="Category name is required" Display="Dynamic" /><br />
  <dnn:LabelControl ID="plDescription" runat="server" Text="Description" />
  <asp:TextBox ID="CategoryDescription" runat="server" TextMode="MultiLine" Rows="3" /><br />
  <asp:Button ID="cmdUpdate" runat="server" Text="Update" />
  <asp:Button ID="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" />
</asp:Panel>
