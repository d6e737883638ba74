Imports System.IO
Imports Xunit

' Jobs 20, 21, 23 and 24: billing, the ledger, the module settings and the PayPal payment notice.
Public Class AdminTests

    ' Gives a user a balance in AAPUsers, as fees and payments leave one.
    Private Shared Sub SetBalance(ByVal UserID As Integer, ByVal Balance As Double)
        ' Deleting first lets the insert succeed whether or not the user already has a row, so the
        ' test starts from exactly the given balance with every feedback counter at zero.
        Site.Rows("delete from AAPUsers where UserID=@p0", UserID)
        Site.Rows("insert into AAPUsers (UserID,TotalPositives,TotalNegatives,TotalNeutrals,Balance,Created,UniquePositives,UniqueNegatives) values (@p0,0,0,0,@p1,@p2,0,0)", UserID, Balance, Now.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    <Fact>
    Public Sub BillingListsBalancesAndMailsNoticesOnlyForBalancesAbove0()
        SetBalance(4, 7.25)
        SetBalance(1, -2)
        Dim Host As New Browser("host")
        Host.Open("/tabid/1/ctl/AAPBilling/mid/1/Default.aspx")
        Assert.Contains("buyeronly", Host.Text)
        Assert.Contains("7.25", Host.Text)
        Assert.Contains("/tabid/1/ctl/AAPLedger/mid/1/UserID/4/Default.aspx", Host.Page)
        ' The count is taken before the click because earlier runs may already have left notices
        ' in the host's mailbox.
        Dim Mails As Integer = Site.Mails("host@example.com", "balance due").Count
        Host.Click("cmdSend")
        Assert.Contains("Payment Notices sent", Host.Text)
        Assert.Contains("balance due of $7.25.", Site.Mails("buyeronly@example.com", "balance due").Last())
        Assert.Equal(Mails, Site.Mails("host@example.com", "balance due").Count)
    End Sub

    ''' <summary>
    ''' The ledger's running balance comes from its rows: debits of 10 and 2.5 give 10.00 and 12.50,
    ''' and a credit of 4.5 brings it to 8.00. The stored balance in AAPUsers was reset to 0, so it
    ''' moves on its own to 0 - 4.5 = -4.5.
    ''' </summary>
    <Fact>
    Public Sub LedgerShowsTheRunningBalanceAndAddsACredit()
        SetBalance(4, 0)
        Site.Rows("delete from AAPLedgers where UserID=4")
        Site.Rows("insert into AAPLedgers (UserID,Debit,Credit,Reference,LedgerDate,ItemID) values (4,10,0,'Fees lamp','2026-01-02 00:00:00',0)")
        Site.Rows("insert into AAPLedgers (UserID,Debit,Credit,Reference,LedgerDate,ItemID) values (4,2.5,0,'Fees vase','2026-01-03 00:00:00',0)")
        Dim Host As New Browser("host")
        Host.Open("/tabid/1/ctl/AAPLedger/mid/1/UserID/4/Default.aspx")
        Assert.Contains("Fees lamp 10.00 0.00 10.00", Host.Text)
        Assert.Contains("Fees vase 2.50 0.00 12.50", Host.Text)
        Host.Click("btnAdd")
        Host.SetField("txtReference", "Cheque 17")
        Host.SetField("txtAmount", "4.5")
        Host.Click("btnUpdate")
        Assert.Contains("Cheque 17 0.00 4.50 8.00", Host.Text)
        Assert.Equal(-4.5, CDbl(Site.Value("select Balance from AAPUsers where UserID=4")), 6)
        Host.Click("btnAdd")
        Host.SetField("txtAmount", "ten")
        Host.Click("btnUpdate")
        ' A non-numeric amount shows an error and stores nothing, so user 4 keeps the three rows:
        ' two debits and one credit.
        Assert.Contains("Error:", Host.Text)
        Assert.Equal(3, CInt(Site.Value("select count(*) from AAPLedgers where UserID=4")))
    End Sub

    <Fact>
    Public Sub SettingsLoadAndSaveTheFeesAndRefuseANonNumber()
        Dim Host As New Browser("host")
        Try
            Host.Open("/tabid/1/ctl/Settings/mid/1/Default.aspx")
            ' The field's full name carries the control's prefix, so it is found by its ending.
            Assert.Equal("0", Host.Fields.First(Function(F) F.Key.EndsWith("txtBoldFee")).Value)
            Host.SetField("txtBoldFee", "0.75")
            Host.SetField("txtWinningBidPer", "4")
            Host.SetField("txtListingFee", "0.25")
            Host.PostBack("cmdUpdate")
            Assert.Equal(0.75, CDbl(Site.Value("select BoldFee from AAPAuctionSettings")))
            Assert.Equal(4.0, CDbl(Site.Value("select WinningBidPer from AAPAuctionSettings")))
            Host.Open("/tabid/1/ctl/Settings/mid/1/Default.aspx")
            Assert.Equal("0.75", Host.Fields.First(Function(F) F.Key.EndsWith("txtBoldFee")).Value)

            Host.SetField("txtListingFee", "two")
            Host.PostBack("cmdUpdate")
            ' The whole save is refused, so the listing fee keeps the 0.25 stored by the first
            ' save.
            Assert.Contains("Error:", Host.Text)
            Assert.Equal(0.25, CDbl(Site.Value("select ListingFee from AAPAuctionSettings")))
        Finally
            ' Every fee goes back to 0 even when an assert fails, because the fee totals asserted
            ' in EndedAuctionTests only add up when the settings charge nothing.
            Site.Rows("update AAPAuctionSettings set ListingFee=0, BoldFee=0, HighLightFee=0, GalleryFee=0, WinningBidPer=0")
        End Try
    End Sub

    <Fact>
    Public Sub PayPalNoticeCreditsOnlyWhenVerifiedAndLogsAZeroAmount()
        SetBalance(3, 20)
        Dim PayPal As New Browser()
        Dim Notice As String = "txn_type=web_accept&payment_status=Completed&txn_id=T1&receiver_email=admin%40example.com&item_name=Auction+fees&custom=3&mc_gross="
        Try
            PayPal.PostForm("/DesktopModules/DNNAuction/PayPalIPN2.aspx", Notice & "5.00")
            ' Before the VERIFIED answer is set, the same notice changes nothing and the balance
            ' stays at 20.
            Assert.Equal(20.0, CDbl(Site.Value("select Balance from AAPUsers where UserID=3")))
            ' Opening this page with answer=VERIFIED is what makes the next identical notice count
            ' as verified.
            PayPal.Open("/PayPalStandIn.ashx?answer=VERIFIED")
            PayPal.PostForm("/DesktopModules/DNNAuction/PayPalIPN2.aspx", Notice & "5.00")
            ' The verified payment takes 20 - 5.00 = 15 off the balance and writes a credit row
            ' whose Reference is the notice's item_name.
            Assert.Equal(15.0, CDbl(Site.Value("select Balance from AAPUsers where UserID=3")))
            Assert.Equal(5.0, CDbl(Site.Value("select Credit from AAPLedgers where UserID=3 and Reference='Auction fees'")))
            ' A notice with mc_gross of 0 credits nothing and is logged to event.log with the
            ' portal and the user from the custom field.
            PayPal.PostForm("/DesktopModules/DNNAuction/PayPalIPN2.aspx", Notice & "0")
            Assert.Contains("POTENTIAL PAYPAL PAYMENT FRAUD PortalID=0 PortalName=Auction Site UserID=3", File.ReadAllText(Path.Combine(Site.RunFolder, "event.log")))
        Finally
            ' This resets the answer to INVALID, the state the first post of this test relies on.
            PayPal.Open("/PayPalStandIn.ashx?answer=INVALID")
        End Try
    End Sub

End Class
