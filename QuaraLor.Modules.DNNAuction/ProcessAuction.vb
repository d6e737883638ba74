Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports QuaraLor.Modules.DNNAuction.zForums
Imports System.Web.UI.Page
Imports MessagingInterfaceMI

Public Class ProcessAuction
    Dim context As HttpContext = HttpContext.Current
    ''' <summary>
    ''' An empty ID becomes -1 so the WHERE clause still ends in a number. The reader is returned
    ''' open for the caller to read and close.
    ''' </summary>
    Function getuser(ByVal UserID As String) As SqlDataReader
        If UserID = "" Then
            UserID = "-1"
        End If
        Dim Conn As New ConnectDB
        getuser = Conn.SQLDataReader1("Select * from {ObjectQualifier}Users where UserID=" & UserID)
    End Function
    ''' <summary>
    ''' Closes out one ended item: it mails each bidder a win or loss notice, builds the seller's
    ''' summary and fee total, mails the seller, debits the fees to the seller's ledger and sets
    ''' Informed=1.
    ''' </summary>
    Sub endbidding(ByVal ItemID As Integer, ByVal ItemURL As String)
        Dim itemdb As New ItemsDB
        Dim oitem As ItemsDB.ItemDetails = itemdb.GetItemDetails(ItemID)
        Dim osellerUserName As String
        Dim osellerEmail As String
        Dim osellerFullName As String
        Dim SQL As String
        ' This seller reader stays open until near the end, because its Email, names, UserName and
        ' UserID are used in every bidder mail and again in the seller mail and ledger entry.
        Dim oUserReader As SqlDataReader = getuser(oitem.UserID)
        oUserReader.Read()
        Dim oAPPSettings As SqlDataReader
        Dim oHighLightFee As Double
        Dim oBoldFee As Double
        Dim oGalleryFee As Double
        Dim oListingFee As Double
        Dim oWinningBidPer As Double
        SQL = "select Quantity,BidWinner,Bid,UserID,ProxyBid from AAPitembids where ItemID=" & ItemID
        ' Sorts by highest bid first, with the earliest Posted breaking ties; this is also the
        ' order of the winner lines in the seller's summary.
        SQL = SQL & " order by Bid desc,Posted"
        Dim ADC As New ConnectDB
        Dim oDR As DataSet = ADC.SQLdataset(SQL)
        Dim obuyeds As SqlDataReader
        Dim obuyerreader As SqlDataReader
        Dim obuyerUserName As Object
        Dim obuyerEmail As Object
        Dim obuyerFullName As String
        Dim obuyerAddress As String
        Dim oFinalBody As String
        Dim oFinalBodyOwner As String
        Dim oMailFooter As String
        Dim Counter As Integer
        Dim bidqty As Integer
        Dim Subject As String
        Dim Body As String
        Dim FinalPrice As Double
        oFinalBody = ""
        Dim oFinalBodyHeader As String = "E-mail  (Quantity)" & vbCrLf
        oMailFooter = vbCrLf & vbCrLf & "You can rate the buyer or seller by logging in and clicking the 'Rating' tab. " & _
            "Thank you for joining our auction site."
        Dim H As New HTMLEmail
        Dim HTML As String
        Dim OriginalQty As Integer = oitem.Quantity
        Counter = 0
        ' Starting with the seller reader gives the final Close an object when there are no bids.
        ' After any bid row, it holds the last buyer reader, which the loop has already closed.
        obuyeds = oUserReader
        HTML = H.GetSiteURL("DesktopModules/DNNAuction/")
        For Counter = 0 To oDR.Tables(0).DefaultView.Count - 1
            With oDR.Tables(0).Rows(Counter)
                ' Runs one user lookup per bid row, so a user with several bid rows gets several
                ' mails. Rows whose user is not found send nothing.
                obuyeds = getuser(.Item("UserID").ToString)
                If obuyeds.Read Then
                    obuyerUserName = obuyeds.Item("UserName")
                    obuyerEmail = obuyeds.Item("Email")
                    obuyerFullName = Trim(obuyeds("FirstName")) + " " + Trim(obuyeds.Item("LastName"))
                    obuyerAddress = ""
                    ' A bid wins only if it is flagged BidWinner and CurrentBid reaches
                    ' ReservePrice. With CurrentBid 50 and ReservePrice 60, every bidder, flagged
                    ' or not, gets the loss notice.
                    If .Item("BidWinner") And oitem.CurrentBid >= oitem.ReservePrice Then
                        oFinalBodyHeader = oFinalBodyHeader & "<a href=""mailto:" & HttpUtility.HtmlEncode(CStr(obuyerEmail)) & """>" & HttpUtility.HtmlEncode(CStr(obuyerEmail)) & "</a>  (" & .Item("Quantity") & ")" & vbCrLf
                        ' The template is reloaded for each bidder because the winner and loser
                        ' templates alternate through the same stored copy in H.
                        H.loademailformat("Winner.htm")
                        H.newHTML()
                        H.Subject = "Congratulations you won the bidding for " & oitem.ItemName
                        insertrating(ItemID, oitem.UserID, .Item("UserID"))
                    Else
                        H.loademailformat("Itemnotwon.htm")
                        H.newHTML()
                        H.Subject = "Sorry you lost the bidding for item " & oitem.ItemName
                    End If
                    H.Email = obuyerEmail
                    H.SendTo = obuyerFullName
                    H.replacehtml("itemid", ItemID)
                    H.replacehtml("itemname", HttpUtility.HtmlEncode(CStr(oitem.ItemName)))
                    H.replacehtml("qty", (.Item("Quantity")))
                    H.replacehtml("endbid", oitem.endbid.ToString)
                    H.replacehtml("itemurl", ItemURL)
                    H.replacehtml("buyerusername", HttpUtility.HtmlEncode(CStr(obuyerUserName)))
                    H.replacehtml("buyername", HttpUtility.HtmlEncode(obuyerFullName))
                    H.replacehtml("buyeraddress", obuyerAddress)
                    H.replacehtml("finalprice", FormatNumber(oitem.CurrentBid, 2))
                    H.replacehtml("yourmaxbid", FormatNumber(.Item("ProxyBid"), 2))
                    H.replacehtml("selleremail", "<a href=""mailto:" & HttpUtility.HtmlEncode(CStr(oUserReader("Email"))) & """>" & HttpUtility.HtmlEncode(CStr(oUserReader("Email"))) & "</a>")
                    H.send()
                End If
                obuyeds.Close()
            End With
        Next
        FinalPrice = oitem.CurrentBid
        ' The branch looks only at CurrentBid: any nonzero value produces the summary with
        ' whatever winner lines the loop gathered, which may be none.
        If FinalPrice <> 0 Then
            oFinalBodyOwner = "Winning Bid is " & FormatNumber(FinalPrice, 2) & vbCrLf & vbCrLf
            oFinalBodyOwner = oFinalBodyHeader & vbCrLf & vbCrLf & oFinalBodyOwner & "Please contact the winner(s) by e-mail. " & oMailFooter
        Else
            oFinalBodyOwner = "No Winning Bidders.  You can relist the item." & vbCrLf
        End If
        ' The summary is inserted into an HTML template, so its line breaks become <br>.
        oFinalBodyOwner = Replace(oFinalBodyOwner, vbCrLf, "<br>")
        '*** 2nd search gets fees
        SQL = "select WinningBidFlatFee,ListingFee,WinningBidFeePer from AAPCategories where CategoryID=" & oitem.CategoryID.ToString
        Dim drCategory As SqlDataReader
        ' Read at the fee step below. With no category row, all three category values stay zero
        ' and the site-wide settings apply.
        drCategory = New ConnectDB().SQLDataReader1(SQL)
        '*** 3rd search gets settings
        SQL = "Select * from AAPAuctionSettings"
        oAPPSettings = New ConnectDB().SQLDataReader1(SQL)
        oAPPSettings.Read()
        oHighLightFee = oAPPSettings.Item("HighLightFee")
        oBoldFee = oAPPSettings.Item("BoldFee")
        oGalleryFee = oAPPSettings.Item("GalleryFee")
        oListingFee = oAPPSettings.Item("ListingFee")
        oWinningBidPer = oAPPSettings.Item("WinningBidPer")
        oAPPSettings.Close()
        Dim oTotalFees As Double
        Dim ocatWinningFee As Double
        Dim ocatFlatFee As Double
        Dim TemplistingFee As Double
        ocatWinningFee = 0
        TemplistingFee = 0
        ocatFlatFee = 0
        If drCategory.Read Then
            TemplistingFee = drCategory.Item("ListingFee")
            ocatWinningFee = drCategory.Item("WinningBidFeePer")
            ocatFlatFee = drCategory.Item("WinningBidFlatFee")
        End If
        oTotalFees = 0
        ' The site ListingFee is added only when the category ListingFee is zero or absent; a
        ' nonzero category listing fee is not itself added to the total.
        If TemplistingFee = 0 Then oTotalFees = oTotalFees + oListingFee
        ' The category percentage is used unless it is zero, in which case the site WinningBidPer
        ' applies.
        If ocatWinningFee = 0 Then ocatWinningFee = oWinningBidPer
        ' Each display option adds its site fee only when the item has the flag set and that fee
        ' is positive.
        If oitem.Bold And oBoldFee > 0 Then
            oTotalFees = oTotalFees + oBoldFee
        End If
        If oitem.Highlight And oHighLightFee > 0 Then
            oTotalFees = oTotalFees + oHighLightFee
        End If
        If oitem.Gallery And oGalleryFee > 0 Then
            oTotalFees = oTotalFees + oGalleryFee
        End If
        '*** set fees
        Dim osellerfeeitem As Double
        osellerfeeitem = 0
        If ocatWinningFee > 0 Then
            ' Example: Quantity 2, FinalPrice 50 and rate 5 give 2*50*5/100 = 5, and a flat fee of
            ' 1 raises the total by 6. The flat fee is added only when this percentage fee is
            ' positive, so a zero final price adds neither.
            osellerfeeitem = oitem.Quantity * FinalPrice * ocatWinningFee / 100
            If osellerfeeitem > 0 Then
                oTotalFees = oTotalFees + osellerfeeitem + ocatFlatFee
            End If
        End If
        '*** Send E-mail to seller
        If H.loademailformat("Informseller.htm") Then
            H.Email = oUserReader("Email")
            H.SendTo = oUserReader("FirstName") + " " + oUserReader("LastName")
            H.Subject = "End of Auction " + oitem.ItemName
            H.replacehtml("sellerusername", HttpUtility.HtmlEncode(CStr(oUserReader("UserName"))))
            H.replacehtml("itemname", HttpUtility.HtmlEncode(CStr(oitem.ItemName)))
            H.replacehtml("itemid", ItemID.ToString)
            H.replacehtml("endbid", oitem.endbid.ToString)
            H.replacehtml("itemurl", ItemURL)
            H.replacehtml("selleremailbody", oFinalBodyOwner)
            H.replacehtml("totalfees", oTotalFees.ToString)
            H.send()
        End If
        addledger(oUserReader.Item("UserID"), ItemID, oitem.ItemName, oTotalFees, 0, New ConnectDB().ymd(Now))
        ' Setting Informed=1 drops the item from GetAuctionsThatEnded, which selects only
        ' Informed=0 rows.
        SQL = "update AAPitems set informed=1,TotalFees=" & oTotalFees
        SQL = SQL & " where ItemID=" & ItemID.ToString
        oUserReader.Close()
        obuyeds.Close()
        drCategory.Close()
        Dim UpdateConn As New ConnectDB
        UpdateConn.SQLExecute(SQL)
    End Sub
    ''' <summary>
    ''' Inserts a ledger row, then shifts the user's Balance by Debit minus Credit in a separate
    ''' statement on a new connection.
    ''' </summary>
    Sub addledger(ByVal UserID As String, ByVal ItemID As String, ByVal Reference As String, ByVal Debit As Double, ByVal Credit As Double, ByVal LedgerDate As Date)
        Dim SQL As String
        ' Single quotes in Reference are doubled for the SQL literal, so "Owner's lamp" is stored
        ' as typed.
        SQL = "insert into AAPLedgers (UserID,Debit,Credit,Reference,LedgerDate,ItemID) values ( " & UserID & "," & Debit & "," & Credit & ",'" & Replace(Reference, "'", "''") & "','" & LedgerDate & "','" & ItemID & "')"
        Dim Conn As New ConnectDB
        Conn.SQLExecute(SQL)
        ' Arithmetic binds tighter than &, so Debit - Credit is computed first; Debit 6 and Credit
        ' 0 append "6", raising Balance by 6.
        SQL = "update AAPUsers set Balance=Balance+" & Debit - Credit & " where UserID=" & UserID
        Conn = New ConnectDB
        Conn.SQLExecute(SQL)
    End Sub
    ''' <summary>
    ''' Ensures the rated user has an AAPUsers row, then inserts a rating row unless one already
    ''' exists for this ItemID and RatedUserID, whatever its UserID. Repeated calls therefore add
    ''' nothing.
    ''' </summary>
    Sub insertrating1(ByVal ItemID As Integer, ByVal RatedUserID As Integer, ByVal UserID As Integer)
        AddAAPUser(RatedUserID)
        Dim SQL As String
        Dim Conn As New ConnectDB
        Dim oReader As SqlDataReader = Conn.SQLDataReader1("Select * from AAPRatings where ItemID=" & ItemID.ToString & " and RatedUserID=" & RatedUserID.ToString)
        If oReader.Read = False Then
            SQL = "insert into AAPRatings(ItemID,RatedUserID,UserID) values (" & ItemID.ToString & "," & RatedUserID & "," & UserID.ToString & ")"
            Conn = New ConnectDB
            Conn.SQLExecute(SQL)
        End If
        oReader.Close()
    End Sub
    ''' <summary>
    ''' Called from endbidding with the seller then the buyer, it creates one row with the seller as
    ''' RatedUserID and one with the buyer as RatedUserID.
    ''' </summary>
    Sub insertrating(ByVal ItemID As Integer, ByVal RatedUserID As Integer, ByVal UserID As Integer)
        insertrating1(ItemID, RatedUserID, UserID)
        insertrating1(ItemID, UserID, RatedUserID)
    End Sub

    ''' <summary>
    ''' Creates an AAPUsers row with zero counters, zero Balance and a Created value from ymd(Now)
    ''' when none exists; an existing row is left as it is.
    ''' </summary>
    Sub AddAAPUser(ByVal UserID As String)
        Dim SQL As String
        Dim oReader As SqlDataReader
        Dim Conn As New ConnectDB
        SQL = "Select * from AAPUsers where UserID=" & UserID.ToString
        oReader = Conn.SQLDataReader1(SQL)
        If Not oReader.Read Then
            SQL = "insert into AAPUsers(UserID,TotalPositives,TotalNegatives,TotalNeutrals,Balance,Created,UniquePositives,UniqueNegatives) " & _
            " values (" & UserID & ",0,0,0,0,'" & New ConnectDB().ymd(Now) & "',0,0)"
            Conn = New ConnectDB
            Conn.SQLExecute(SQL)
        End If
        oReader.Close()
    End Sub


    Function GetAuctionsThatEnded(ByVal SortBy As String) As DataSet
        ' An empty sort falls back to newest EndBid first. Any given sort goes through the same
        ' character filter used in Billing.
        If SortBy = "" Then SortBy = "EndBid desc"
        Dim SQL As String
        Dim SD As String = "AAPItems.ItemID,Itemname,CurrentBid,TotalBids,EndBid,CategoryID," & _
        "CAST(ItemDescription AS char(400)) AS ItemDescription"
        ' Selects only items whose EndBid is at or before now and that endbidding has not yet
        ' marked Informed.
        SQL = "select " & SD & " from AAPItems where " & _
        " EndBid<='" & New ConnectDB().ymd(Now) & "' " & _
        " and Informed=0 order by " & System.Text.RegularExpressions.Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim Conn As New ConnectDB
        GetAuctionsThatEnded = Conn.SQLdataset(SQL)
    End Function
End Class
