Partial Public Class AAPItemInfo

    Protected WithEvents Message As Global.System.Web.UI.WebControls.Label

    Protected WithEvents ItemNo As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SignIn As Global.System.Web.UI.WebControls.Label

    Protected WithEvents WatchthisItem As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents ImageTop As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Image4 As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Image5 As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents Table1 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents Title As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblCurrentBid As Global.System.Web.UI.WebControls.Label

    Protected WithEvents CurrentBid As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblReservePrice As Global.System.Web.UI.WebControls.Label

    Protected WithEvents cmdPlaceaBid As Global.System.Web.UI.WebControls.Button

    Protected WithEvents cmdBuyItNow As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents PBCurrentBid As Global.System.Web.UI.WebControls.Label

    Protected WithEvents PBMaxBid As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents CompareValidator1 As Global.System.Web.UI.WebControls.CompareValidator

    Protected WithEvents REQ1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents IncrementBid As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents Submit1 As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents rowBid As Global.System.Web.UI.WebControls.TableRow

    Protected WithEvents SBMaxBidText As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SBMaxBid As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SBCurrentBidText As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SBCurrentBid As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblUserName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Submit2 As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    Protected WithEvents RowConfirm As Global.System.Web.UI.WebControls.TableRow

    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Quantity As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Timeleft As Global.System.Web.UI.WebControls.Label

    Protected WithEvents ListingEnds As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Started As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents BidHistory As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents DGBidHistory As Global.System.Web.UI.WebControls.DataGrid

    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    Protected WithEvents tableCom As Global.System.Web.UI.WebControls.Table

    Protected WithEvents pnlBidHistory As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents HighBidder As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents lblHighBidder As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Table9 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SellerInfo As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents FeedbackScore As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents PositiveFeedback As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label18 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents MemberSince As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label19 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents ReadFeedback As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents Label21 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents AskSeller As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    Protected WithEvents SellerID As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents Label25 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lstSubject As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents lblmessage As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents Label26 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblSenttoUserName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents chkSendCopyToEmail As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents cmdSend As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Table2 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents pnlAskSeller As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Location As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents ShipTo As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Table3 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents Table7 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents Label22 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Description As Global.System.Web.UI.WebControls.Label

    Protected WithEvents PaymentMethod As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Table8 As Global.System.Web.UI.WebControls.Table

    Protected WithEvents pnlContent As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents TopPicture As Global.System.Web.UI.WebControls.ImageButton
End Class
