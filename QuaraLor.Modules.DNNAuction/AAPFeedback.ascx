<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.AAPFeedBack" %>
<asp:Menu ID="Menu" runat="server" Orientation="Horizontal"><Items><asp:MenuItem Text="My Auction" Selectable="false" /></Items></asp:Menu>
<asp:Label ID="Message" runat="server" CssClass="NormalRed" />
<asp:Panel ID="pnlPostFeedback" runat="server" Visible="false">
  <asp:Label ID="lblFeedbackForum" runat="server" Text="Leave feedback" /> <asp:Label ID="Label3" runat="server" />
  <asp:DataGrid ID="DGLeaveFeedback" runat="server" AutoGenerateColumns="false" DataKeyField="RatingID" AllowSorting="true"
      OnEditCommand="DataEdit" OnCancelCommand="DataCancel" OnUpdateCommand="DataUpdate" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Item"><ItemTemplate><%# Eval("ItemID") %> <%# Eval("ItemName") %>: <%# Eval("Username") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Your feedback" Visible="false">
        <EditItemTemplate>
          <asp:RadioButton ID="Positive" runat="server" GroupName="Score" Text="Positive" Checked="true" />
          <asp:RadioButton ID="Neutral" runat="server" GroupName="Score" Text="Neutral" />
          <asp:RadioButton ID="Negative" runat="server" GroupName="Score" Text="Negative" />
          <asp:TextBox ID="Comments" runat="server" Columns="40" />
          <asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Cancel" Text="Cancel" />
        </EditItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Rating"><ItemTemplate><%# GetRating(Convert.ToInt32(Eval("Score"))) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Comment"><ItemTemplate><%# Eval("Comments") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</asp:Panel>
<asp:Panel ID="pnlContent" runat="server">
  <h3><asp:Label ID="UserName1" runat="server" /> (<asp:Label ID="Rating" runat="server" />)</h3>
  <asp:ImageButton ID="TopPicture" runat="server" Visible="false" />
  <asp:Label ID="Label12" runat="server" Text="Member since" />: <asp:Label ID="AccountCreated" runat="server" /> <asp:Label ID="Country" runat="server" /><br />
  <asp:Label ID="Label4" runat="server" Text="Positives" />: <asp:Label ID="Positives" runat="server" />
  <asp:Label ID="Label7" runat="server" Text="Unique positives" />: <asp:Label ID="UniquePositives" runat="server" />
  <asp:Label ID="Label8" runat="server" Text="Neutrals" />: <asp:Label ID="Neutrals" runat="server" />
  <asp:Label ID="Label20" runat="server" Text="Negatives" />: <asp:Label ID="Negatives" runat="server" />
  <asp:Label ID="Label10" runat="server" Text="Unique negatives" />: <asp:Label ID="UniqueNegatives" runat="server" />
  <asp:Label ID="Label9" runat="server" /><br />
  <table>
    <tr><td><asp:Label ID="Label13" runat="server" /></td><td><asp:Label ID="Label14" runat="server" Text="Past 7 days" /></td><td><asp:Label ID="Label15" runat="server" Text="Past month" /></td><td><asp:Label ID="Label16" runat="server" Text="Past 6 months" /></td></tr>
    <tr><td><asp:Label ID="Label17" runat="server" Text="Positive" /></td><td><asp:Label ID="Past7Positive" runat="server" /></td><td><asp:Label ID="PastMonthPositive" runat="server" /></td><td><asp:Label ID="Past6MonthsPositive" runat="server" /></td></tr>
    <tr><td><asp:Label ID="Label18" runat="server" Text="Neutral" /></td><td><asp:Label ID="Past7Neutral" runat="server" /></td><td><asp:Label ID="PastMonthNeutral" runat="server" /></td><td><asp:Label ID="Past6MonthsNeutral" runat="server" /></td></tr>
    <tr><td><asp:Label ID="Label19" runat="server" Text="Negative" /></td><td><asp:Label ID="Past7Negative" runat="server" /></td><td><asp:Label ID="PastMonthNegative" runat="server" /></td><td><asp:Label ID="Past6MonthsNegative" runat="server" /></td></tr>
    <tr><td><asp:Label ID="Label21" runat="server" Text="Total" /></td><td><asp:Label ID="TPast7" runat="server" /></td><td><asp:Label ID="TPastMonth" runat="server" /></td><td><asp:Label ID="TPast6Months" runat="server" /></td></tr>
  </table>
  <asp:Button ID="LeaveFeedback" runat="server" Text="Leave feedback" />
  <asp:DataGrid ID="DGRatings" runat="server" AutoGenerateColumns="false" DataKeyField="RatingID" AllowSorting="true" OnSortCommand="Sort_Grid">
    <Columns>
      <asp:TemplateColumn HeaderText="Item" SortExpression="ItemID"><ItemTemplate><%# Eval("ItemID") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="From" SortExpression="Username"><ItemTemplate><%# Eval("Username") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn Visible="false" />
      <asp:TemplateColumn HeaderText="Rating"><ItemTemplate><%# GetRating(Convert.ToInt32(Eval("Score"))) %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Comment"><ItemTemplate><%# Eval("Comments") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Date" SortExpression="Posted"><ItemTemplate><%# Eval("Posted") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</asp:Panel>
