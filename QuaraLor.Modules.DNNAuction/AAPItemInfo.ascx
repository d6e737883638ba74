<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPItemInfo" %>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="pnlContent" runat="server">
<asp:Table ID="Table1" runat="server">
  <asp:TableRow>
    <asp:TableCell>Item # <asp:Label ID="ItemNo" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:Label ID="SignIn" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:LinkButton ID="WatchthisItem" runat="server" CausesValidation="false" /></asp:TableCell>
  </asp:TableRow>
</asp:Table>
<h3><asp:Label ID="Title" runat="server" /></h3>
<asp:Table ID="Table7" runat="server">
  <asp:TableRow>
    <asp:TableCell><asp:ImageButton ID="ImageTop" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture" /><asp:ImageButton ID="TopPicture" runat="server" Visible="false" CausesValidation="false" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell>
      <asp:ImageButton ID="Image1" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture 1" />
      <asp:ImageButton ID="Image2" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture 2" />
      <asp:ImageButton ID="Image3" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture 3" />
      <asp:ImageButton ID="Image4" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture 4" />
      <asp:ImageButton ID="Image5" runat="server" Visible="false" CausesValidation="false" AlternateText="Picture 5" />
    </asp:TableCell>
  </asp:TableRow>
</asp:Table>
<asp:Table ID="Table9" runat="server">
  <asp:TableRow>
    <asp:TableCell><asp:Label ID="lblCurrentBid" runat="server" />: <asp:Label ID="CurrentBid" runat="server" /> <asp:Label ID="lblReservePrice" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:Button ID="cmdPlaceaBid" runat="server" Text="Place a Bid" CausesValidation="false" /><asp:Button ID="cmdBuyItNow" runat="server" Text="Buy It Now" Visible="false" CausesValidation="false" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow ID="rowBid" Visible="false">
    <asp:TableCell>
      <asp:Label ID="Label2" runat="server" Text="Current Bid" />: <asp:Label ID="PBCurrentBid" runat="server" /><br />
      Your maximum bid: <asp:TextBox ID="PBMaxBid" runat="server" />
      <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="PBMaxBid" Operator="GreaterThanEqual" Type="Double" ValueToCompare="0" Display="Dynamic" />
      <asp:RequiredFieldValidator ID="REQ1" runat="server" ControlToValidate="PBMaxBid" ErrorMessage="Required" Display="Dynamic" />
      <asp:TextBox ID="IncrementBid" runat="server" style="display:none" />
    </asp:TableCell>
    <asp:TableCell><input type="submit" id="Submit1" runat="server" value="Review Bid" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow ID="RowConfirm" Visible="false">
    <asp:TableCell>
      <asp:Label ID="Label6" runat="server" Text="Please confirm" /><br />
      <asp:Label ID="SBMaxBidText" runat="server" /> <asp:Label ID="SBMaxBid" runat="server" /><br />
      <asp:Label ID="SBCurrentBidText" runat="server" /> <asp:Label ID="SBCurrentBid" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" Text="User" />: <asp:Label ID="lblUserName" runat="server" />
    </asp:TableCell>
    <asp:TableCell><input type="submit" id="Submit2" runat="server" value="Submit Bid" causesvalidation="false" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><asp:Label ID="Label8" runat="server" Text="Quantity" />: <asp:Label ID="Quantity" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:Label ID="Label9" runat="server" Text="Time left" />: <asp:Label ID="Timeleft" runat="server" /> <asp:Label ID="ListingEnds" runat="server" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><asp:Label ID="Label10" runat="server" Text="Started" />: <asp:Label ID="Started" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:Label ID="Label11" runat="server" Text="Bid history" />: <asp:LinkButton ID="BidHistory" runat="server" CausesValidation="false" /></asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><asp:Label ID="Label12" runat="server" Text="High bidder" />: <asp:HyperLink ID="HighBidder" runat="server" /> <asp:Label ID="lblHighBidder" runat="server" Visible="false" /></asp:TableCell>
  </asp:TableRow>
</asp:Table>
<asp:Panel ID="pnlBidHistory" runat="server" Visible="false">
  <asp:Table ID="tableCom" runat="server">
    <asp:TableRow><asp:TableCell>
      <asp:DataGrid ID="DGBidHistory" runat="server" AutoGenerateColumns="false">
        <Columns>
          <asp:TemplateColumn HeaderText="Delete"><ItemTemplate><asp:CheckBox ID="chkID" runat="server" /></ItemTemplate></asp:TemplateColumn>
          <asp:BoundColumn DataField="UserName" HeaderText="Bidder" />
          <asp:TemplateColumn HeaderText="Bid"><ItemTemplate><%# ShowBid(Convert.ToDouble(Eval("Bid"))) %></ItemTemplate></asp:TemplateColumn>
          <asp:BoundColumn DataField="Posted" HeaderText="Date" />
          <asp:TemplateColumn HeaderText="Bid ID"><ItemTemplate><asp:Label ID="ID" runat="server" Text='<%# Eval("BidID") %>' /></ItemTemplate></asp:TemplateColumn>
          <asp:BoundColumn DataField="Quantity" HeaderText="Quantity" />
        </Columns>
      </asp:DataGrid>
      <asp:Button ID="cmdDelete" runat="server" Text="Delete" CausesValidation="false" />
      <asp:Button ID="Button1" runat="server" Text="Close" CausesValidation="false" />
    </asp:TableCell></asp:TableRow>
  </asp:Table>
</asp:Panel>
<asp:Table ID="Table8" runat="server">
  <asp:TableRow><asp:TableCell><asp:Label ID="Label15" runat="server" Text="Seller" />: <asp:HyperLink ID="SellerInfo" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><asp:Label ID="Label16" runat="server" Text="Feedback score" />: <asp:Label ID="FeedbackScore" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><asp:Label ID="Label17" runat="server" Text="Positive feedback" />: <asp:Label ID="PositiveFeedback" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><asp:Label ID="Label18" runat="server" Text="Member since" />: <asp:Label ID="MemberSince" runat="server" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><asp:Label ID="Label19" runat="server" Text="" /><asp:HyperLink ID="ReadFeedback" runat="server" Text="Read feedback" /></asp:TableCell></asp:TableRow>
  <asp:TableRow><asp:TableCell><asp:Label ID="Label21" runat="server" Text="" /><asp:LinkButton ID="AskSeller" runat="server" Text="Ask seller a question" CausesValidation="false" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Panel ID="pnlAskSeller" runat="server" Visible="false">
  <asp:Table ID="Table2" runat="server">
    <asp:TableRow><asp:TableCell>From: <asp:Label ID="lblFrom" runat="server" /> To: <asp:Label ID="lblTo" runat="server" /><asp:TextBox ID="SellerID" runat="server" style="display:none" /></asp:TableCell></asp:TableRow>
    <asp:TableRow><asp:TableCell><asp:Label ID="Label25" runat="server" Text="Subject" />:
      <asp:DropDownList ID="lstSubject" runat="server">
        <asp:ListItem>Question about item: </asp:ListItem>
        <asp:ListItem>Question about payment: </asp:ListItem>
        <asp:ListItem>Question about shipping: </asp:ListItem>
      </asp:DropDownList></asp:TableCell></asp:TableRow>
    <asp:TableRow><asp:TableCell><asp:TextBox ID="lblmessage" runat="server" TextMode="MultiLine" Rows="5" Columns="50" /></asp:TableCell></asp:TableRow>
    <asp:TableRow><asp:TableCell><asp:Label ID="Label26" runat="server" Text="Sent to" />: <asp:Label ID="lblSenttoUserName" runat="server" />
      <asp:CheckBox ID="chkSendCopyToEmail" runat="server" Text="Send a copy to my e-mail" />
      <asp:Button ID="cmdSend" runat="server" Text="Send" CausesValidation="false" /></asp:TableCell></asp:TableRow>
  </asp:Table>
</asp:Panel>
<asp:Table ID="Table3" runat="server">
  <asp:TableRow><asp:TableCell><asp:Label ID="Label13" runat="server" Text="Location" />: <asp:Label ID="Location" runat="server" /></asp:TableCell>
    <asp:TableCell><asp:Label ID="Label14" runat="server" Text="Ships to" />: <asp:Label ID="ShipTo" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Label ID="Label22" runat="server" Text="Description" />
<div><asp:Label ID="Description" runat="server" /></div>
Payment: <asp:Label ID="PaymentMethod" runat="server" />
</asp:Panel>
