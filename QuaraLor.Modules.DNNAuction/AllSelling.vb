Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Imports QuaraLor.Modules.DNNAuction.zForums
Imports System.Web.UI.Page
Imports MessagingInterfaceMI
Imports System.Web
Public Class AllSelling
    ''' <summary>
    ''' This is taken once per instance, and every query and the delete below are limited to this
    ''' seller.
    ''' </summary>
    Dim UserID As String = (New GetUserID).GetUserID()
    Dim context As HttpContext = HttpContext.Current

    ''' <summary>
    ''' Open listings are those whose endbid is at or after the ymd-formatted current time. GetSold
    ''' and GetUnSold use endbid at or before it, so an item ending exactly at that moment appears
    ''' in both lists. Sold and unsold differ only in TotalBids being above 0 or equal to 0.
    ''' </summary>
    Function GetSelling(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        Dim SD As String = ""
        SQL = "select StartBid,Featured,Quantity,Selltype,Informed,ItemID,ItemName," & _
        "CurrentBid,TotalBids,EndBid,FirstBid from AAPitems where UserID=" & UserID.ToString & _
        " and endbid>='" & New ConnectDB().ymd(Now) & "' order by " & SortBy
        Dim Conn As New ConnectDB
        GetSelling = Conn.SQLdataset(SQL)
    End Function
    Function DeleteItem(ByVal ID As String) As Boolean
        Dim SQL As String
        Dim Conn As New ConnectDB
        Dim oDR As DataSet
        ID = CStr(Val(ID))
        ' Any item with bids blocks the delete and returns False. This check looks at the item id
        ' alone, while the delete itself also needs the item to belong to this user.
        SQL = "select TotalBids from AAPItems where ItemID=" & ID & " and TotalBids>0"
        oDR = Conn.SQLdataset(SQL)
        If oDR.Tables(0).DefaultView.Count = 0 Then
            SQL = "delete from  AAPItems where ItemID=" & ID.ToString & " and UserID=" & UserID
            Conn = New ConnectDB
            Conn.SQLExecute(SQL)
            ' True means no bids were found, not that a row was removed. An id that matches none
            ' of this user's items still returns True.
            DeleteItem = True
        Else
            DeleteItem = False
        End If
    End Function
    Function GetSold(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        SQL = "select Featured,Quantity,Selltype,Informed,ItemID,ItemName," & _
        "CurrentBid,TotalBids,EndBid,FirstBid from AAPitems where UserID=" & UserID & _
         " and TotalBids>0 and endbid<='" & New ConnectDB().ymd(Now) & "' order by " & SortBy
        Dim Conn As New ConnectDB
        GetSold = Conn.SQLdataset(SQL)
    End Function
    Function GetUnSold(ByVal SortBy As String) As DataSet
        If SortBy = "" Then SortBy = "EndBid desc"
        SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim SQL As String
        Dim SD As String = ""
        SQL = "select Featured,Quantity,Selltype,Informed,ItemID,ItemName," & _
        "CurrentBid,TotalBids,EndBid,FirstBid from AAPitems where UserID=" & UserID.ToString & _
        " and TotalBids=0  and endbid<='" & New ConnectDB().ymd(Now) & "' order by " & SortBy
        Dim Conn As New ConnectDB
        GetUnSold = Conn.SQLdataset(SQL)
    End Function
End Class
