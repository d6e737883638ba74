Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Imports System.Web
Imports QuaraLor.Modules.DNNAuction.zForums
Imports System.Web.UI.Page
Imports MessagingInterfaceMI
Public Class AllBuying
    ''' <summary>
    ''' This is read once, when the object is built. Every query in the class filters on it, so an
    ''' instance keeps serving the user it was created for.
    ''' </summary>
    Private UserID As String = (New GetUserID).GetUserID()
    Dim context As HttpContext = HttpContext.Current


    Function GetWatchList(ByVal SortBy As String) As DataSet
        ' An empty sort falls back to latest closing first. The regex then drops every character
        ' other than letters, digits, underscore, whitespace, commas and dots, so "ItemName
        ' (desc)" becomes "ItemName desc". Every list query in this class opens with these same
        ' two steps.
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        ' UserName comes from joining Users on the item's userid, so it names the seller, not the
        ' watcher.
        SQL = "select aapwatchlists.ItemID,Startbid,CurrentBid,TotalBids,EndBid,ItemName,aapwatchlists.watchlistID,UserName " & _
                "from aapwatchlists,aapitems,{ObjectQualifier}Users where aapitems.userid={ObjectQualifier}Users.userid and aapwatchlists.ItemID=aapitems.itemID and aapwatchlists.UserID=" & UserID.ToString & " order by " & SortBy
        Dim Conn As New ConnectDB
        GetWatchList = Conn.SQLdataset(SQL)
    End Function

    Function DeleteWatchList(ByVal ID As String) As Boolean
        Dim SQL As String
        ' Val keeps only a leading number, so "12abc" gives 12 and text with no number gives 0.
        ' The method returns True whether or not a row was deleted.
        ID = CStr(Val(ID))
        SQL = "delete from  aapwatchlists where aapwatchlists.WatchListID=" & ID.ToString
        Dim Conn As New ConnectDB
        Conn.SQLExecute(SQL)
        DeleteWatchList = True
    End Function
    ''' <summary>
    ''' Lists the user's AAPitembids rows whose Informed is 0, whether they are winning or not.
    ''' GetItemsWon and GetItemsIDidnotWin split the rows with Informed=1 by BidWinner 1 and 0.
    ''' </summary>
    Function GetBidding(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        Dim SD As String
        Dim WB As String = ""
        SD = "Startbid,AAPitembids.quantity,proxybid,AAPitembids.UserID,Bid," & _
        "CurrentBid,TotalBids,EndBid,SellType,ItemName,AAPitembids.ItemID "
        SQL = "select " & SD & " from AAPitembids,AAPitems where AAPitembids.ItemID=" & _
        "AAPitems.itemID and AAPitembids.UserID=" & UserID.ToString & _
         " and Informed=0 order by " & SortBy
        Dim Conn As New ConnectDB
        GetBidding = Conn.SQLdataset(SQL)
    End Function

    ''' <summary>
    ''' Only rows that are both flagged as won and already informed appear here.
    ''' </summary>
    Function GetItemsWon(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        Dim SD As String
        Dim WB As String = ""
        SD = "Startbid,AAPitembids.quantity,proxybid,AAPitembids.UserID,Bid," & _
        "CurrentBid,TotalBids,EndBid,SellType,ItemName,AAPitembids.ItemID "
        SQL = "select " & SD & " from AAPitembids,AAPitems where AAPitembids.ItemID=" & _
        "AAPitems.itemID and AAPitembids.UserID=" & UserID.ToString & _
        " and BidWinner=1 and Informed=1  order by " & SortBy
        Dim Conn As New ConnectDB
        GetItemsWon = Conn.SQLdataset(SQL)
    End Function

    Function GetItemsIDidnotWin(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        Dim SD As String
        Dim WB As String = ""
        SD = "Startbid,AAPitembids.quantity,proxybid,AAPitembids.UserID,Bid," & _
        "CurrentBid,TotalBids,EndBid,SellType,ItemName,AAPitembids.ItemID "
        SQL = "select " & SD & " from AAPitembids,AAPitems where AAPitembids.ItemID=" & _
        "AAPitems.itemID and AAPitembids.UserID=" & UserID.ToString & _
        " and BidWinner=0 and Informed=1  order by " & SortBy
        Dim Conn As New ConnectDB
        GetItemsIDidnotWin = Conn.SQLdataset(SQL)
    End Function
End Class
