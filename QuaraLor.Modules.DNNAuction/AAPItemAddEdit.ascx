<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPItemAddEdit" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:HyperLink ID="YourItemisListed" runat="server" Visible="false" Text="Your item is listed: view it" />
<asp:Panel ID="pnlContent" runat="server">
<asp:Table ID="table1" runat="server">
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plLotNo" runat="server" Text="Item #" /></asp:TableCell>
    <asp:TableCell><asp:Label ID="lblItemID" runat="server" /> <asp:Label ID="Approved" runat="server" Visible="false" /> <asp:Label ID="AccountID" runat="server" Visible="false" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plTitle" runat="server" Text="Title" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="ItemName" runat="server" Columns="50" />
      <asp:RequiredFieldValidator ID="Requiredfieldvalidator2" runat="server" ControlToValidate="ItemName" ErrorMessage="Title is required" Display="Dynamic" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plCategory" runat="server" Text="Categories" /></asp:TableCell>
    <asp:TableCell>
      <asp:ListBox ID="ItemCats" runat="server" Rows="3" /> <asp:Button ID="cmdCorrectDelete" runat="server" Text="Remove" CausesValidation="false" />
      <asp:ListBox ID="ItemCatIDs" runat="server" style="display:none" />
      <asp:Label ID="CategoryID" runat="server" Visible="false" /><br />
      <asp:DropDownList ID="SubCategory" runat="server" AutoPostBack="true" DataTextField="CategoryName" DataValueField="CategoryID" CausesValidation="false" />
      <asp:Label ID="lblCategoryName" runat="server" /><br />
      <asp:ListBox ID="lstSubCat" runat="server" Rows="5" DataTextField="CategoryName" DataValueField="CategoryID" SelectionMode="Multiple" />
      <asp:Button ID="cmdAddCat" runat="server" Text="Add" CausesValidation="false" />
    </asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plDescription" runat="server" Text="Description" /></asp:TableCell>
    <asp:TableCell><dnn:TextEditor ID="ItemDescription" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plPictures" runat="server" Text="Pictures" /></asp:TableCell>
    <asp:TableCell>
      <asp:Image ID="Image1" runat="server" Visible="false" /><asp:Image ID="Image2" runat="server" Visible="false" /><asp:Image ID="Image3" runat="server" Visible="false" /><asp:Image ID="Image4" runat="server" Visible="false" /><asp:Image ID="Image5" runat="server" Visible="false" />
      <asp:Table ID="table2" runat="server">
        <asp:TableRow><asp:TableCell><input type="file" id="File1" runat="server" /></asp:TableCell></asp:TableRow>
        <asp:TableRow><asp:TableCell><input type="file" id="File2" runat="server" /></asp:TableCell></asp:TableRow>
        <asp:TableRow><asp:TableCell><input type="file" id="File3" runat="server" /></asp:TableCell></asp:TableRow>
        <asp:TableRow><asp:TableCell><input type="file" id="File4" runat="server" /></asp:TableCell></asp:TableRow>
        <asp:TableRow><asp:TableCell><input type="file" id="File5" runat="server" /></asp:TableCell></asp:TableRow>
      </asp:Table>
    </asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plQuantity" runat="server" Text="Quantity" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="Quantity" runat="server" Text="1" />
      <asp:RangeValidator ID="RangeValidator1" runat="server" ControlToValidate="Quantity" Type="Integer" MinimumValue="1" MaximumValue="100000" ErrorMessage="Quantity must be 1 or more" Display="Dynamic" /></asp:TableCell></asp:TableRow>
  <asp:TableRow ID="rowDuration" Visible="false"><asp:TableCell><dnn:LabelControl ID="plDuration" runat="server" Text="Duration" /></asp:TableCell>
    <asp:TableCell>
      <asp:DropDownList ID="Days" runat="server">
        <asp:ListItem Value="1">1 day</asp:ListItem>
        <asp:ListItem Value="3">3 days</asp:ListItem>
        <asp:ListItem Value="5">5 days</asp:ListItem>
        <asp:ListItem Value="7" Selected="True">7 days</asp:ListItem>
        <asp:ListItem Value="10">10 days</asp:ListItem>
      </asp:DropDownList>
      <asp:TextBox ID="ClosingDate" runat="server" Visible="false" /></asp:TableCell></asp:TableRow>
  <asp:TableRow ID="rowStartEnd" Visible="false"><asp:TableCell><dnn:LabelControl ID="plStart" runat="server" Text="Start" /> <asp:Label ID="LblStart" runat="server" /></asp:TableCell>
    <asp:TableCell><dnn:LabelControl ID="plEnd" runat="server" Text="End" /> <asp:Label ID="lblEnd" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plStartingPrice" runat="server" Text="Starting price" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="StartPrice" runat="server" Text="0" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plReservePrice" runat="server" Text="Reserve price" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="ReservePrice" runat="server" Text="0" />
      <asp:CompareValidator ID="CompareValidator2" runat="server" ControlToValidate="ReservePrice" Operator="DataTypeCheck" Type="Double" ErrorMessage="Not a number" Display="Dynamic" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plIncrementBid" runat="server" Text="Bid increment" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="IncrementBid" runat="server" Text="1" />
      <asp:RangeValidator ID="RangeValidator2" runat="server" ControlToValidate="IncrementBid" Type="Double" MinimumValue="0.01" MaximumValue="1000000" ErrorMessage="Increment must be above 0" Display="Dynamic" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plBuyItNowPrice" runat="server" Text="Buy It Now price" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="BuyItNow" runat="server" Text="0" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plLocation" runat="server" Text="Location" /></asp:TableCell>
    <asp:TableCell><asp:TextBox ID="Location" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plPaymentMethod" runat="server" Text="Payment" /></asp:TableCell>
    <asp:TableCell><asp:Table ID="tblPayment" runat="server"><asp:TableRow><asp:TableCell>
      <asp:CheckBox ID="PaymentMethod1" runat="server" Text="PayPal" /> <asp:CheckBox ID="PaymentMethod2" runat="server" Text="Money Order" />
      <asp:CheckBox ID="PaymentMethod3" runat="server" Text="Personal Check" /> <asp:CheckBox ID="PaymentMethod4" runat="server" Text="See Item Description" />
    </asp:TableCell></asp:TableRow></asp:Table></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plWherewillyouDeliver" runat="server" Text="Delivery" /></asp:TableCell>
    <asp:TableCell><asp:DropDownList ID="Delivery" runat="server">
        <asp:ListItem>Will ship worldwide</asp:ListItem>
        <asp:ListItem>Will ship within my country</asp:ListItem>
        <asp:ListItem>Pick up only</asp:ListItem>
      </asp:DropDownList></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plDeliveryFee" runat="server" Text="Delivery fee" /></asp:TableCell>
    <asp:TableCell><asp:DropDownList ID="DeliveryFee" runat="server">
        <asp:ListItem>Buyer pays</asp:ListItem>
        <asp:ListItem>Seller pays</asp:ListItem>
        <asp:ListItem>See item description</asp:ListItem>
      </asp:DropDownList></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><dnn:LabelControl ID="plSpecialListingOptions" runat="server" Text="Listing options" /></asp:TableCell>
    <asp:TableCell><asp:CheckBox ID="Featured" runat="server" Text="Featured" /> <asp:CheckBox ID="Bold" runat="server" Text="Bold" />
      <asp:CheckBox ID="Highlight" runat="server" Text="Highlight" /> <asp:CheckBox ID="Gallery" runat="server" Text="Gallery" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Button ID="cmdUpdate" runat="server" Text="Update" />
<asp:Button ID="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:Button ID="cmdDelete" runat="server" Text="Delete" CausesValidation="false" />
</asp:Panel>
