Imports System
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI


''' <summary>
''' Loads, lists, searches, creates and edits AAPItems rows, and also places bids and marks winners.
''' It derives from PortalModuleBase so that Submitbuyitnow and submitbid can call EditUrl to build
''' the item page address passed to ProcessAuction.endbidding.
''' </summary>
Public Class ItemsDB
    Inherits Entities.Modules.PortalModuleBase

''' <summary>
''' In-memory copy of one AAPItems row as filled by GetItemDetails. When no row matches, the caller
''' gets these defaults back, with ItemID "0".
''' </summary>
Public Class ItemDetails
    Public ItemID As String = "0"
    Public UserID As String = ""
    Public ItemName As String = ""
    Public CategoryID As String = ""
    Public ItemDescription As String = ""
    Public Approved As Boolean = False
    Public CurrentBid As Double = "0.0"
    Public StartPrice As Double = "0.0"
    Public ReservePrice As Double = "0.0"
    Public IncrementBid As Double = "0.0"
    Public BuyItNow As Double = "0.0"
    Public Gallery As Boolean = False
    Public Featured As Boolean = False
    Public Highlight As Boolean = False
    Public Bold As Boolean = False
    Public Quantity As Integer = 0
    Public Payment As String = ""
    Public Shipping As String = ""
    Public Delivery As String = ""
    Public DeliveryFee As String = ""
    Public Location As String = ""
    Public Days As Integer = 0
    Public TotalBids As Integer = 0
    ''' <summary>
    ''' Both dates default to the moment the object is built, so an item that was not found looks as
    ''' if it ends then.
    ''' </summary>
    Public startbid As Date = Now
    Public endbid As Date = Now
    Public ItemURL As String
End Class

''' <summary>
''' Returns every bid row for the item with the bidder's user name, highest Bid first; among equal
''' bids, the earliest Posted comes first.
''' </summary>
Public Function BidHistory(ByVal ItemID As Integer) As DataSet

Dim txt As String = "select OProxyBid,BidID,Bid,Posted,Quantity,UserName from AAPbids,{ObjectQualifier}Users where AAPbids.UserID={ObjectQualifier}Users.UserID and ItemID=" & ItemID & " order by Bid desc,Posted"
Dim connect As New ConnectDB

Return connect.SQLdataset(txt)

End Function


Public Function GetItemDetails(ByVal ItemID As String) As ItemDetails

' An empty id becomes 0 so the query stays well formed and simply finds no row.
If ItemID = "" Then ItemID = "0"

Dim txt As String
Dim dr As SqlDataReader
Dim i As New connectDB

txt = "select * from AAPItems where ItemID=" & ItemID
dr = i.SQLDataReader1(txt)

GetItemDetails = New ItemDetails

With GetItemDetails
' With no row the defaults stay. The five text fields from Payment to Location go through cdbnull
' and ItemURL is tested for DBNull. All other columns are assigned directly, so a NULL in any of
' them throws on conversion.
If dr.Read Then


    .ItemID = dr("ItemID")
    .UserID = dr("UserID")
    .ItemName = dr("ItemName")
    .CategoryID = dr("CategoryID")
    .ItemDescription = dr("ItemDescription")
    .Approved = dr("Approved")
    .CurrentBid = dr("CurrentBid")
    .StartPrice = dr("StartPrice")
    .ReservePrice = dr("ReservePrice")
    .IncrementBid = dr("IncrementBid")
    .BuyItNow = dr("BuyItNow")
    .Gallery = dr("Gallery")
    .Featured = dr("Featured")
    .Highlight = dr("Highlight")
    .Bold = dr("Bold")
    .Quantity = dr("Quantity")
    .Payment = cdbnull(dr("Payment"))
    .Shipping = cdbnull(dr("Shipping"))
    .Delivery = cdbnull(dr("Delivery"))
    .DeliveryFee = cdbnull(dr("DeliveryFee"))
    .Location = cdbnull(dr("Location"))
    .Days = dr("Days")
    .startbid = dr("startbid")
    .endbid = dr("endbid")
    .TotalBids = dr("TotalBids")
    .ItemURL = ""
    If Not IsDBNull(dr("ItemURL")) Then .ItemURL = dr("ItemURL")
End If
End With
dr.Close()

End Function

''' <summary>
''' Returns the value unchanged unless it is DBNull, which becomes an empty string.
''' </summary>
Private Function cdbnull(ByVal Str)
    If Not IsDBNull(Str) Then Return Str
    Return ""
End Function

Public Sub Delete(ByVal ItemID As String)
Dim txt As String
Dim connect As New ConnectDB

' Deletes by ItemID alone, with no owner or bid check, unlike AllSelling.DeleteItem.
txt = " delete from AAPItems where ItemID=" & ItemID

connect.SQLExecute(txt)

End Sub

Public Function SearchItems(ByVal SearchText As String, Optional ByVal UserID As String = "", Optional ByVal Sortby As String = "") As DataSet

Dim txt As String
Dim connect As ConnectDB

If Not SearchText = "" Then

    ' Single quotes are doubled and double quotes removed. Each space-separated word then becomes
    ' one lower-cased LIKE test. A leading minus negates a word, and a plus sign inside a word
    ' stands for a space, so "big+box" matches the phrase "big box".
    SearchText = Replace(SearchText, "'", "''")
    SearchText = Replace(SearchText, """", "")

    Dim SearchAr() As String
    SearchAr = Split(SearchText, " ")

    Dim boolstr, word, word2, logic As String
    Dim counter, limit As Integer


    limit = UBound(SearchAr)
    counter = 0
    boolstr = ""
    word2 = ""
    logic = ""

    For counter = 0 To limit
        word2 = Replace(LCase(SearchAr(counter)), "+", " ")
        If Left(word2, 1) = "-" Then
            word2 = Mid(word2, 2)
            logic = "NOT"
        Else
            logic = ""
        End If
         
        ' Two spaces in a row give an empty word, and its LIKE '%%' matches every name.
        boolstr = boolstr & logic & " (Itemname LIKE '%" & word2 & "%' ) and "
    Next

    ' Drops the final "and " left after the last word. For "red -old" the result is " (Itemname
    ' LIKE '%red%' ) and NOT (Itemname LIKE '%old%' ) ".
    boolstr = Mid(boolstr, 1, Len(boolstr) - 4)


    Dim fld As String

    ' The description is cast to char(400), so it is cut or padded to 400 characters.
    fld = "ItemURL,Bold,Highlight,Gallery,Featured,AAPItems.ItemID,Itemname,CurrentBid,TotalBids,EndBid,CategoryID,CAST(ItemDescription AS char(400)) AS ItemDescription"

    ' Only items with EndBid at or after the current ymd-formatted time are returned. UserID
    ' limits the results to one seller, and Sortby is appended only when it is given.
    txt = "select " & fld & " from AAPItems " & " where " & boolstr & " and EndBid>='" & New ConnectDB().ymd(Now) & "'"
    If UserID <> "" Then
        txt = txt & " and UserID=" & UserID
    End If

    If Sortby <> "" Then
        txt = txt & " order by " & Sortby
    End If


    connect = New ConnectDB

    Return connect.SQLdataset(txt)
Else
    ' An empty search returns an empty result that still has AAPItems' columns, through the
    ' always-false where 1=0.
    txt = "select * from AAPItems where 1=0"
    connect = New ConnectDB
    Return connect.SQLdataset(txt)
End If

End Function

''' <summary>
''' Returns the category id followed by all of its descendants, comma separated, by calling itself
''' for each child row in categoryname order. Each child's id is written both before its recursive
''' result and as that result's first entry, so ids repeat. If 1 has children 2 and 3 and 2 has
''' child 4, the result for 1 is "1,2,2,4,4,3,3". A category without children returns its own id
''' alone.
''' </summary>
Public Function GetCategoryChildrenID(ByVal CategoryID As String) As String

    If CategoryID = "" Then CategoryID = "0"
    Dim s As String
    Dim dr As SqlDataReader
    Dim cats As String

    s = "select * from AAPCategories where CategoryParent=" & CategoryID & " order by categoryname"
    Dim i As New connectDB
    dr = i.SQLDataReader1(s)

    GetCategoryChildrenID = CategoryID
    

    If dr.HasRows Then

        cats = ""

        While dr.Read

            cats = dr("CategoryID").ToString

            GetCategoryChildrenID = GetCategoryChildrenID & "," & cats & "," & GetCategoryChildrenID(cats)

        End While

    End If


    dr.Close()


End Function

''' <summary>
''' Returns open items linked to the category through AAPItemCats. "Buy Now" keeps items with
''' BuyItNow above 0, "Auction" keeps those with 0, and any other AuctionType adds no filter.
''' Featured can only narrow the list. SearchText becomes LIKE tests exactly as in SearchItems, and
''' Sort is always appended.
''' </summary>
Public Function GetItems(ByVal Categoryid As Integer, Optional ByVal Sort As String = "ItemName", Optional ByVal AuctionType As String = "", Optional ByVal Featured As Boolean = False, Optional ByVal SearchText As String = "") As DataSet

Dim txt As String
Dim connect As ConnectDB

txt = "select AAPItems.* from AAPItems,AAPItemCats where AAPItems.ItemID=AAPItemCats.ItemID and AAPItemCats.CategoryID=" & Categoryid.ToString & " and EndBid>='" & New ConnectDB().ymd(Now) & "' "

If AuctionType = "Buy Now" Then
    txt = txt & " and BuyItNow>0 "
End If

If AuctionType = "Auction" Then
    txt = txt & " and BuyItNow=0 "
End If

If Featured Then
    txt = txt & " and Featured<>0 "
End If

If Not SearchText = "" Then

    SearchText = Replace(SearchText, "'", "''")
    SearchText = Replace(SearchText, """", "")

    Dim SearchAr() As String
    SearchAr = Split(SearchText, " ")

    Dim boolstr, word, word2, logic As String
    Dim counter, limit As Integer


    limit = UBound(SearchAr)
    counter = 0
    boolstr = ""
    word2 = ""
    logic = ""

    For counter = 0 To limit
        word2 = Replace(LCase(SearchAr(counter)), "+", " ")
        If Left(word2, 1) = "-" Then
            word2 = Mid(word2, 2)
            logic = "NOT"
        Else
            logic = ""
        End If


        boolstr = boolstr & logic & " (Itemname LIKE '%" & word2 & "%' ) and "
    Next

    boolstr = Mid(boolstr, 1, Len(boolstr) - 4)

    txt = txt & "and " & boolstr

End If

    txt = txt & " order by " & Sort

connect = New ConnectDB

Return connect.SQLdataset(txt)

End Function

Public Function ItemsForApproval() As DataSet

Dim txt As String
Dim connect As ConnectDB

txt = "select *,categoryname from AAPItems,AAPcategories where AAPItems.categoryid=AAPcategories.categoryid and  approved=0"
connect = New ConnectDB

Return connect.SQLdataset(txt)

End Function

''' <summary>
''' The approval is written first, then the item is reloaded to get its CategoryID for
''' AAPCategoriesDB.AddItemCtr. Nothing checks whether the item was already approved, so a repeat
''' call reaches AddItemCtr again.
''' </summary>
Public Sub ApproveItem(ByVal ItemID As String)
Dim txt As String
Dim connect As New connectDB

txt = "update AAPItems set approved=1 where Itemid=" & ItemID

connect.SQLExecute(txt)

Dim cats As AAPCategoriesDB
Dim itm As ItemDetails
itm = GetItemDetails(ItemID)

cats = New AAPCategoriesDB()
Call cats.AddItemCtr(itm.CategoryID)

End Sub

''' <summary>
''' Saves one upload under ~/AuctionPictures/&lt;ID&gt;/ with a thumbnail beside it, and returns the
''' file name followed by ";". It returns an empty string when no file was posted or the extension
''' is not one of the listed picture types.
''' </summary>
Private Function SavePicture(ByVal FileX As HtmlControls.HtmlInputFile, ByVal ID As String) As String

Dim FileName As String = ""


Dim di As IO.DirectoryInfo

If FileX.PostedFile.FileName.Length > 0 Then

            Dim fname As String = HttpContext.Current.Request.MapPath("~/AuctionPictures/" & ID) & "/"
            di = New IO.DirectoryInfo(fname)

            ' The folder is created before the extension check, so a rejected upload still leaves
            ' the folder behind.
            If Not di.Exists Then di.Create()


            FileName = GetFileNameOnly(FileX.PostedFile.FileName)
            ' Only pictures are kept: any other file would be served from the site as it is.
            If Array.IndexOf({".jpg", ".jpeg", ".gif", ".png", ".bmp"}, LCase(IO.Path.GetExtension(FileName))) < 0 Then Return ""

            FileX.PostedFile.SaveAs(fname & FileName)

            ' Image.FromFile keeps the saved file open until img.Dispose below.
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(fname & FileName)
            Dim fmt As System.Drawing.Imaging.ImageFormat = img.RawFormat

            Dim i, r, x, y, w, h, s As Integer
            Const HSize = 200
            Const VSize = 200

            r = 0
            i = 0
            s = 0
            x = VSize
            y = HSize
            w = HSize
            h = VSize

            'Checks the width to look for a fall, and it is assumed it is proprotional

            r = img.Width
            i = img.Height
            ' Both limits are 200, so a picture smaller than 200 on both sides keeps its size.
            ' Otherwise the side that exceeds 200 by more is set to 200 and the other side is
            ' scaled in proportion: 800 x 600 gives 200 x 150, and 300 x 600 gives 100 x 200.
            If r < y And i < x Then

                w = r
                h = i

            Else

                s = r - y
                Dim sHold As Integer = i - x
                If s > sHold Then

                    w = y
                    h = i / r * (w)


                Else

                    h = x
                    w = r / i * ((h))

                End If


            End If

            Dim bmp As New Bitmap(img, w, h)
            ' The thumbnail name adds "Thumb.JPG" to the full file name, so "cat.png" gives
            ' "cat.pngThumb.JPG". The file is written in the original image's format, whatever the
            ' suffix says.
            bmp.Save(fname & FileName & "Thumb.JPG", fmt)

            img.Dispose()
            bmp.Dispose()

    End If

    If FileName = "" Then
        Return ""
    Else
        Return FileName & ";"
    End If

End Function

''' <summary>
''' Saves up to five uploads and joins their returned names, for example "a.jpg;b.png;". ItemURL is
''' written only when at least one picture was saved, and then the new list replaces the old one
''' instead of adding to it.
''' </summary>
Public Sub savepictures(ByVal ItemID As String, ByVal File1 As HtmlControls.HtmlInputFile, ByVal File2 As HtmlControls.HtmlInputFile, ByVal File3 As HtmlControls.HtmlInputFile, ByVal File4 As HtmlControls.HtmlInputFile, ByVal File5 As HtmlControls.HtmlInputFile)

    Dim pics As String = ""

    pics = SavePicture(File1, ItemID)
    pics = pics & SavePicture(File2, ItemID)
    pics = pics & SavePicture(File3, ItemID)
    pics = pics & SavePicture(File4, ItemID)
    pics = pics & SavePicture(File5, ItemID)

    If pics <> "" Then

        Dim connect As New ConnectDB
        connect.SQLExecute("update AAPitems set ItemURL='" & pics & "' where ItemID=" & ItemID)

    End If

End Sub

Private Function GetFileNameOnly(ByVal FN As String) As String

    ' InStrRev gives the 1-based position of the last backslash, which as a 0-based Substring
    ' start skips just past it, so "C:\pics\cat.jpg" gives "cat.jpg". With no backslash it returns
    ' 0 and the whole name is kept, and Path.GetFileName then strips any remaining path.
    GetFileNameOnly = IO.Path.GetFileName(FN.Substring(InStrRev(FN, "\")))

End Function

Public Function AddItem(ByVal CategoryID As String, ByVal ItemName As String, ByVal ItemDescription As String, ByVal Approved As Boolean, ByVal Quantity As String, ByVal Days As String, ByVal StartPrice As Double, ByVal ReservePrice As Double, ByVal IncrementBid As Integer, ByVal BuyItNow As String, ByVal Location As String, ByVal Payment As String, ByVal Delivery As String, ByVal DeliveryFee As String, ByVal Featured As Boolean, ByVal Bold As Boolean, ByVal Highlight As Boolean, ByVal Gallery As Boolean, ByVal File1 As HtmlControls.HtmlInputFile, ByVal File2 As HtmlControls.HtmlInputFile, ByVal File3 As HtmlControls.HtmlInputFile, ByVal File4 As HtmlControls.HtmlInputFile, ByVal File5 As HtmlControls.HtmlInputFile, Optional ByVal ClosingDate As String = "") As String

Dim txt As String = ""
Dim userid As String = New GetUserID().GetUserID()
Dim startbid, endbid As Date

startbid = Now

' A positive Days sets the end that many 24-hour spans after now. Otherwise a parsable ClosingDate
' is used and Days is recomputed with DateDiff in days. With neither, endbid keeps Date's default
' value. CInt throws on non-numeric Days.
If CInt(Days) > 0 Then
    endbid = DateAdd(DateInterval.Hour, (CInt(Days) * 24), startbid)
ElseIf IsDate(ClosingDate) Then
    endbid = Convert.ToDateTime(ClosingDate)
    Days = DateDiff(DateInterval.Day, startbid, endbid)
End If

    ' Text values go through SQLTrim, flags through SQLBolean, and numeric arguments are written
    ' in as given. FeesPaid and Informed start at 0.
    txt = "INSERT INTO AAPItems ( " & _
                "CategoryID,ItemName,UserID,Approved,ItemDescription,Quantity,Days,StartPrice,ReservePrice,IncrementBid,BuyItNow,Location,Payment,Delivery,DeliveryFee,Featured,Bold,Highlight,Gallery,startbid,endbid,FeesPaid,Informed) " & _
                "VALUES (" & CategoryID & ",'" & (SQLTrim(ItemName)) & "'," & _
                "" & userid & "," & SQLBolean(Approved) & ",'" & (SQLTrim(ItemDescription)) & "'," & Quantity & "," & Days & "," & (StartPrice.ToString) & "," & (ReservePrice.ToString) & "," & (IncrementBid.ToString) & "," & BuyItNow & ",'" & (SQLTrim(Location)) & "','" & (SQLTrim(Payment)) & "','" & (SQLTrim(Delivery)) & "','" & (SQLTrim(DeliveryFee)) & "'," & (SQLBolean(Featured)) & "," & (SQLBolean(Bold)) & "," & (SQLBolean(Highlight)) & "," & (SQLBolean(Gallery)) & ",'" & New ConnectDB().ymd(startbid) & "','" & New ConnectDB().ymd(endbid) & "',0,0)"
            

    Call New ConnectDB().SQLExecute(txt)

    ' The new ItemID is taken as this user's highest ItemID, which relies on no other item of
    ' theirs being inserted in between. Pictures are then saved under that id.
    txt = "select top 1 * from AAPItems where UserID=" & userid & " order by Itemid desc"

    Dim Ds As DataSet = New ConnectDB().SQLDataSet(txt)
    Dim ItemID = Ds.Tables(0).Rows(0).Item("ItemID")

    Call savepictures(ItemID, File1, File2, File3, File4, File5)

    AddItem = ItemID

End Function

''' <summary>
''' Does the same insert as AddItem, but ItemURL is supplied directly and no pictures are saved.
''' There is no ClosingDate, so Days must be positive for endbid to get a value.
''' </summary>
Public Function AddItem2(ByVal CategoryID As String, ByVal ItemName As String, ByVal ItemDescription As String, ByVal Approved As Boolean, ByVal Quantity As String, ByVal Days As String, ByVal StartPrice As Double, ByVal ReservePrice As Double, ByVal IncrementBid As Double, ByVal BuyItNow As String, ByVal Location As String, ByVal Payment As String, ByVal Delivery As String, ByVal DeliveryFee As String, ByVal Featured As Boolean, ByVal Bold As Boolean, ByVal Highlight As Boolean, ByVal Gallery As Boolean, ByVal ItemURL As String) As String

    Dim txt As String = ""
    Dim userid As String = New GetUserID().GetUserID()
    Dim startbid, endbid As Date

    startbid = Now

    If CInt(Days) > 0 Then
        endbid = DateAdd(DateInterval.Hour, (CInt(Days) * 24), startbid)
    End If


    txt = "INSERT INTO AAPItems ( " & _
                "ItemURL,CategoryID,ItemName,UserID,Approved,ItemDescription,Quantity,Days,StartPrice,ReservePrice,IncrementBid,BuyItNow,Location,Payment,Delivery,DeliveryFee,Featured,Bold,Highlight,Gallery,startbid,endbid,FeesPaid,Informed) " & _
                "VALUES ('" & (SQLTrim(ItemURL)) & "'," & CategoryID & ",'" & (SQLTrim(ItemName)) & "'," & _
                "" & userid & "," & SQLBolean(Approved) & ",'" & (SQLTrim(ItemDescription)) & "'," & Quantity & "," & Days & "," & (StartPrice.ToString) & "," & (ReservePrice.ToString) & "," & (IncrementBid.ToString) & "," & BuyItNow & ",'" & (SQLTrim(Location)) & "','" & (SQLTrim(Payment)) & "','" & (SQLTrim(Delivery)) & "','" & (SQLTrim(DeliveryFee)) & "'," & (SQLBolean(Featured)) & "," & (SQLBolean(Bold)) & "," & (SQLBolean(Highlight)) & "," & (SQLBolean(Gallery)) & ",'" & New ConnectDB().ymd(startbid) & "','" & New ConnectDB().ymd(endbid) & "',0,0)"


    Call New ConnectDB().SQLExecute(txt)

    txt = "select top 1 * from AAPItems where UserID=" & userid & " order by Itemid desc"

    Dim Ds As DataSet = New ConnectDB().SQLDataSet(txt)
    Dim ItemID = Ds.Tables(0).Rows(0).Item("ItemID")

    AddItem2 = ItemID

End Function


Private Function SQLTrim(ByVal Value As String) As String
    ' Trims the value and doubles single quotes, so " it's " becomes "it''s".
    Return Replace(Trim(Value), "'", "''")
End Function
Private Function SQLBolean(ByVal IsTrue As Boolean) As String
    Return IIf(IsTrue, "1", "0")
End Function

Public Function SaveItem(ByVal ItemID As String, ByVal CategoryID As String, ByVal ItemName As String, ByVal ItemDescription As String, ByVal Approved As Boolean, ByVal Quantity As String, ByVal StartPrice As Double, ByVal ReservePrice As Double, ByVal IncrementBid As Double, ByVal BuyItNow As String, ByVal Location As String, ByVal Payment As String, ByVal Delivery As String, ByVal DeliveryFee As String, ByVal Featured As Boolean, ByVal Bold As Boolean, ByVal Highlight As Boolean, ByVal Gallery As Boolean, ByVal File1 As HtmlControls.HtmlInputFile, ByVal File2 As HtmlControls.HtmlInputFile, ByVal File3 As HtmlControls.HtmlInputFile, ByVal File4 As HtmlControls.HtmlInputFile, ByVal File5 As HtmlControls.HtmlInputFile) As String

    Dim userid As String = New GetUserID().GetUserID()

    ' Only the current user's own item matches. Days and the bid dates are left unchanged.
    Dim txt As String = "update AAPItems set ItemName='" & SQLTrim(ItemName) & "'," & _
    "CategoryID=" & CategoryID & "," & _
    "Approved=" & SQLBolean(Approved) & "," & _
    "ItemDescription='" & SQLTrim(ItemDescription) & "'," & _
    "Quantity=" & Quantity & "," & _
    "StartPrice=" & (StartPrice.ToString) & "," & _
    "IncrementBid=" & (IncrementBid.ToString) & "," & _
    "ReservePrice=" & (ReservePrice.ToString) & "," & _
    "BuyItNow=" & BuyItNow & "," & _
    "Location='" & SQLTrim(Location) & "'," & _
    "Payment='" & SQLTrim(Payment) & "'," & _
    "Delivery='" & SQLTrim(Delivery) & "'," & _
    "DeliveryFee='" & SQLTrim(DeliveryFee) & "'," & _
    "Featured=" & (SQLBolean(Featured)) & "," & _
    "Bold=" & (SQLBolean(Bold)) & "," & _
    "Highlight=" & (SQLBolean(Highlight)) & "," & _
    "Gallery=" & (SQLBolean(Gallery)) & " where ItemID=" & ItemID & _
    "   and UserID=" & userid

    Dim connect As New ConnectDB

    connect.SQLExecute(txt)

    ' Pictures are saved whether or not the update matched a row. The method returns the SQL text
    ' it built.
    Call savepictures(ItemID, File1, File2, File3, File4, File5)

    Return txt

End Function

''' <summary>
''' Formats the time left until EndBID. Above 60 seconds it works in whole minutes: 1505 minutes
''' gives d=1, h=Int(1505/60) Mod 24=1 and m=25, so "1d 1h 25m ". A difference counted as exactly
''' one minute yields "". Sixty seconds or less gives text such as "45 seconds ", and a past end
''' gives "".
''' </summary>
Public Function Timeleft(ByVal EndBID As Date) As String

Dim RightNow As Date

RightNow = Now

Dim a As Double

a = DateDiff("s", RightNow, EndBID)

Timeleft = ""

If a > 60 Then

    a = DateDiff(DateInterval.Minute, RightNow, EndBID)

    If a > 1 Then

        Dim d, h, m As Integer

        d = (Int(a / 60 / 24))
        h = (Int(a / 60) Mod 24)
        m = (a Mod 60)

        Timeleft = adds(d, "d")
        Timeleft = Timeleft & adds(h, "h")
        Timeleft = Timeleft & adds(m, "m")

    End If

Else

    Timeleft = Timeleft & adds(a, " seconds")

End If

End Function

''' <summary>
''' Any value of 1 or more returns the number, the suffix and a space. A value of 0 or less returns
''' an empty string.
''' </summary>
Private Function adds(ByVal val As Integer, ByVal str As String) As String

    If val > 1 Then
        Return val & str & " "
    ElseIf val > 0 Then
        Return val & str & " "
    End If

    Return ""

End Function

''' <summary>
''' Checks that the item has a buy-it-now price and that TotalBids plus Quantity stays within the
''' item's Quantity. With 5 available and 3 taken, buying 2 is accepted and sells out the item,
''' while buying 3 is refused.
''' </summary>
Public Function Submitbuyitnow(ByVal ItemID As Integer, ByVal UserID As String, ByVal Quantity As Integer) As String

Dim ai As New ItemsDB
Dim itm As ItemDetails = ai.GetItemDetails(ItemID)
Dim txt As String
Dim dr As SqlDataReader
Dim RedirectTourl As String

If itm.BuyItNow <> 0 Then

    If itm.TotalBids + Quantity <= itm.Quantity Then

        txt = "select * from AAPItemBids where ItemID=" & ItemID & " and UserID=" & UserID

        dr = New ConnectDB().SQLDataReader1(txt)

        ' A missing standing row is created as the winner. An existing row keeps its BidWinner
        ' value and only gets its Bid set to the price.
        If Not dr.Read Then

            txt = "insert into AAPitembids (ItemID,UserID,Paid,BidWinner,WatchThisItem) values (" & ItemID & "," & UserID & ",0,1,0)"
            Call New ConnectDB().SQLExecute(txt)

        End If

        dr.Close()

        txt = "update AAPitembids set Bid=" & itm.BuyItNow.ToString & " where ItemID=" & ItemID & " and UserID=" & UserID
        Call New ConnectDB().SQLExecute(txt)

        txt = "insert into AAPbids (ItemID,UserID,Bid,OProxyBid,Quantity,Posted) values (" & ItemID & "," & UserID & "," & itm.BuyItNow.ToString & "," & itm.BuyItNow.ToString & "," & Quantity.ToString & ",'" & New ConnectDB().ymd(Now) & "')"
        Call New ConnectDB().SQLExecute(txt)


        Dim Ds As DataSet

        ' TotalBids is recomputed as the sum of Quantity over all AAPbids rows of the item. An
        ' aggregate always returns one row, so the update below runs.
        txt = "select sum(Quantity) as TQty from AAPbids  where ItemID=" & ItemID
        Ds = New ConnectDB().SQLdataset(txt)

        If Ds.Tables(0).DefaultView.Count > 0 Then

            txt = "update AAPitems set TotalBids=" & Ds.Tables(0).Rows(0).Item("TQty").ToString & ",CurrentBid=" & itm.BuyItNow.ToString & " where ItemID=" & ItemID
            Call New ConnectDB().SQLExecute(txt)

        End If


        ' This uses the TotalBids read before the purchase, so the sale closes only when this
        ' purchase takes the last units. EndBid is set to now, then endbidding gets the item page
        ' URL made by replacing "Edit" with "AAPItemInfo" in EditUrl.
        If itm.TotalBids + Quantity = itm.Quantity Then

            txt = "update AAPitems set EndBid='" & New ConnectDB().ymd(Now) & "' where ItemID=" & ItemID
            Call New ConnectDB().SQLExecute(txt)

            RedirectTourl = Replace(EditUrl("ItemID", ItemID), "Edit", "AAPItemInfo")

            Dim oProcessAuction As New ProcessAuction
            Call oProcessAuction.endbidding(ItemID, RedirectTourl)

        End If

        Submitbuyitnow = "Buy It Now"

    Else
        Submitbuyitnow = "Quantity is over the limit"
    End If

Else
    Submitbuyitnow = "Not a 'Buy It Now'"
End If

End Function

''' <summary>
''' Places a bid and returns a message. The item must still be open, the bidder must exist in Users
''' and must not be the seller. A bid equal to BuyItNow closes the sale at once, and a bid equal to
''' the user's stored ProxyBid is refused. Anything else goes to markbidwinners, where "Reverse
''' Auction" is kept and every other sell type is passed as "Auction".
''' </summary>
Public Function submitbid(ByVal ItemID As Integer, ByVal UserID As String, ByVal Bid As Double, ByVal Quantity As Integer) As String

    Dim txt As String

    Dim dr As SqlDataReader

    txt = "select BuyItNow,StartPrice,MaximumBid,IncrementBid,ReservePrice,Quantity,TotalBids,FirstBid,CurrentBid,EndBid,SellType,ItemName,AAPItems.UserID from AAPItems where ItemID=" & ItemID & " and EndBid>='" & New ConnectDB().ymd(Now) & "'"

    dr = New ConnectDB().SQLDataReader1(txt)

    submitbid = ""

    Dim balanceqty As Double = 0

    If dr.Read Then

        txt = "select * from {ObjectQualifier}Users where UserID=" & UserID


        Dim dru As SqlDataReader = New ConnectDB().SQLDataReader1(txt)

        If dru.Read Then

            If Not dr("UserID") = dru("UserID") Then

                If dr("BuyItNow") = Bid Then

                    Dim selltype As String = cdbnull(dr("SellType"))

                    ' The bid is posted as its own proxy, then every standing row of the item is
                    ' flagged as winner and CurrentBid is set. endbidding runs before EndBid moves
                    ' to now, the opposite order from Submitbuyitnow.
                    postbid(ItemID, UserID, Bid, Bid, Quantity, False, selltype)

                    txt = "update AAPitembids set BidWinner=1 where ItemID=" & ItemID
                    Call New ConnectDB().SQLExecute(txt)

                    txt = "update AAPitems set CurrentBid=" & Bid & " where ItemID=" & ItemID
                    Call New ConnectDB().SQLExecute(txt)

                    Dim RedirectTourl As String
                    RedirectTourl = Replace(EditUrl("ItemID", ItemID), "Edit", "AAPItemInfo")

                    Dim oProcessAuction As New ProcessAuction
                    Call oProcessAuction.endbidding(ItemID, RedirectTourl)

                    Dim txt1 As String = "update AAPItems set EndBid='" & Now & "' where ItemID=" & ItemID
                    Call New ConnectDB().SQLExecute(txt1)

                    submitbid = "Buy It Now"

                    dru.Close()
                    ' Both readers are closed here because Exit Function skips the closes further
                    ' down.
                    dr.Close()

                    Exit Function

                End If

                txt = "select * from AAPitembids where ProxyBid=" & Bid & " and ItemID=" & ItemID & " and UserID=" & UserID

                Dim drbid As SqlDataReader = New ConnectDB().SQLDataReader1(txt)

                If Not drbid.Read Then

                    Dim selltype As String = cdbnull(dr("SellType"))

                    If selltype = "Reverse Auction" Then
                        balanceqty = markbidwinners(ItemID, UserID, balanceqty, Bid, Quantity, False, "Reverse Auction", "")
                    Else
                        balanceqty = markbidwinners(ItemID, UserID, balanceqty, Bid, Quantity, False, "Auction", "")
                    End If


                Else
                    submitbid = "You have already placed a similar bid amount for the item."

                End If
                drbid.Close()

 
            Else
                submitbid = "You can't bid on an item you are selling."
            End If
        Else
            submitbid = "Invalid User ID"
        End If
        dru.Close()

    Else
        submitbid = "Item ID not found or bidding for the item is closed."
    End If
    dr.Close()


    ' With no error message set, the result reports whether the user's standing row ended up with
    ' BidWinner=1.
    If submitbid = "" Then

        txt = "select * from AAPitembids where BidWinner=1 and ItemID=" & ItemID & " and UserID=" & userID

        dr = New ConnectDB().SQLDataReader1(txt)

        If dr.Read Then
            submitbid = "Highest Bid"
        Else
            submitbid = "Outbidded"
        End If

        dr.Close()

    End If

End Function

''' <summary>
''' Recomputes the winners and the current price after a bid, and returns that price, which is also
''' written to CurrentBid. It reads the item without checking that a row came back, so callers must
''' first ensure the item is open, as submitbid does.
''' </summary>
Public Function markbidwinners(ByVal ItemID As Integer, ByVal UserID As String, ByVal WinningBid As Double, ByVal Bid As Double, ByVal Quantity As Integer, ByVal WatchThisItem As Boolean, ByVal SellType As String, ByVal Submit1 As String) As Object
Dim txt As String
Dim dr, jbiddr As SqlDataReader


    txt = "select StartPrice,MaximumBid,IncrementBid,ReservePrice,Quantity,TotalBids,FirstBid,CurrentBid,EndBid,SellType,ItemName,AAPItems.UserID from AAPItems where ItemID=" & ItemID & " and EndBid>='" & New ConnectDB().ymd(Now) & "'"

    dr = New ConnectDB().SQLDataReader1(txt)

    dr.Read()


    txt = "select * from AAPitembids where ItemID=" & ItemID & " and UserID<>" & UserID

    jbiddr = New ConnectDB().SQLDataReader1(txt)

    ' With no other bidder, the price is the reserve if the bid reaches it and the bid itself if
    ' it is below a reserve. Without a reserve it is StartPrice if that is set, otherwise
    ' IncrementBid. So reserve 50 with bid 80 gives 50, and reserve 50 with bid 30 gives 30.
    If Not jbiddr.Read Then

        If dr("ReservePrice") > 0 And Bid >= dr("ReservePrice") Then
            WinningBid = dr("ReservePrice")
        ElseIf dr("ReservePrice") > 0 And Bid < dr("ReservePrice") Then
            WinningBid = Bid
        ElseIf dr("StartPrice") > 0 Then
            WinningBid = dr("StartPrice")
        Else
            WinningBid = dr("IncrementBid")
        End If

            postbid(ItemID, UserID, WinningBid, Bid, Quantity, WatchThisItem, SellType)
        

        txt = "update AAPitembids set BidWinner=1 where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(txt)

        txt = "update AAPitems set CurrentBid=" & WinningBid & " where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(txt)

    Else

        ' With rivals present, the bid is posted at its full value and all winner flags are
        ' cleared before being reassigned.
        postbid(ItemID, UserID, Bid, Bid, Quantity, WatchThisItem, SellType)

        txt = "update AAPitembids set BidWinner=0 where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(txt)

        txt = "select itemBidID,ProxyBid,Email,Quantity,BidWinner,Bid,AAPitembids.UserID from AAPitembids,{ObjectQualifier}Users where AAPitembids.UserID={ObjectQualifier}Users.UserID and AAPitemBids.ItemID=" & ItemID

        ' Auctions rank bids by highest proxy and other sell types by lowest. Equal proxies go to
        ' the earliest Posted.
        If SellType = "Auction" Then
            txt = txt & " order by ProxyBid desc,Posted"
        Else
            txt = txt & " order by ProxyBid,Posted"
        End If

        Dim ItemQTY As Integer
        Dim BQty As Boolean
        ItemQTY = dr("Quantity")
        BQty = ItemQTY > 1

        jbiddr.Close()
        jbiddr = New ConnectDB().SQLDataReader1(txt)

        WinningBid = 0

        Dim LastBidValue As Double = 0
        Dim LastBidUserID As Integer = 0

        ' Rows are flagged as winners in rank order until their quantities cover the item's
        ' Quantity. With 2 units and one-unit proxies of 100, 90 and 80, the 100 and 90 bidders
        ' win, and the loop stops with the reader on the 90 row.
        While jbiddr.Read

            LastBidUserID = jbiddr("UserID")
            LastBidValue = jbiddr("ProxyBid")


            ItemQTY = ItemQTY - jbiddr("Quantity")

            txt = "update AAPitembids set BidWinner=1 where ItemBidID=" & jbiddr("ItemBidID")
            Call New ConnectDB().SQLExecute(txt)

            If ItemQTY <= 0 Then
                Exit While
            End If

        End While

        If ItemQTY <= 0 Then

            If SellType = "Auction" Then

                Dim pBid As Double = jbiddr("ProxyBid")

                ' The next row holds the best losing proxy. The price is that proxy, plus
                ' IncrementBid when the current bidder is the last winner, capped at the last
                ' winner's proxy. In the example the price is 80 or 80 plus the increment, at most
                ' 90; a reserve above 90 makes it 90.
                If jbiddr.Read Then

                    pBid = jbiddr("ProxyBid")

                    If CInt(UserID) <> LastBidUserID Then
                        WinningBid = pBid
                    Else
                        WinningBid = pBid + dr("IncrementBid")
                    End If


                    If dr("ReservePrice") > 0 And dr("ReservePrice") > LastBidValue Then
                        WinningBid = LastBidValue
                    Else
                        WinningBid = IIf(WinningBid > LastBidValue, LastBidValue, WinningBid)
                    End If

                    ' Buy Now or Sell Now in Submit1 sets the price to the next proxy, with no
                    ' cap.
                    If Submit1 = "Buy Now" Or Submit1 = "Sell Now" Then
                        WinningBid = jbiddr("ProxyBid")
                    End If

                Else
                    WinningBid = dr("IncrementBid")
                End If
                
                    ' This applies whether or not a losing bid existed. Once the last winner's
                    ' proxy reaches the reserve while the stored CurrentBid is still below it, the
                    ' price becomes the reserve.
                    If dr("ReservePrice") > 0 And LastBidValue >= dr("ReservePrice") And dr("CurrentBid") < dr("ReservePrice") Then
                        WinningBid = dr("ReservePrice")
                    End If

            Else
                ' For other sell types the reader still sits on the last winner's row, so the
                ' price is that proxy minus IncrementBid.
                WinningBid = jbiddr("ProxyBid") - dr("IncrementBid")
            End If

            ' Winners are charged the price. Losers below the price, and history rows below it,
            ' show their own maximum; history rows at or above the price show the price.
            txt = "update AAPitembids set Bid=" & WinningBid & " where ItemID=" & ItemID & " and BidWinner=1"
            Call New ConnectDB().SQLExecute(txt)

            txt = "update AAPitembids set Bid=ProxyBid where ItemID=" & ItemID & " and Bidwinner=0 and ProxyBid<" & WinningBid
            Call New ConnectDB().SQLExecute(txt)

            txt = "update AAPBids set Bid=OProxyBid where ItemID=" & ItemID & " and OProxyBid<" & WinningBid
            Call New ConnectDB().SQLExecute(txt)

            txt = "update AAPBids set Bid=" & WinningBid & " where ItemID=" & ItemID & " and OProxyBid>=" & WinningBid
            Call New ConnectDB().SQLExecute(txt)

        Else

            ' Uncovered quantity means every bidder won, so the price stays at CurrentBid, or at
            ' IncrementBid when CurrentBid is 0.
            If dr("CurrentBid") = 0 Then
                WinningBid = dr("IncrementBid")
            Else
                WinningBid = dr("CurrentBid")
            End If

        End If

        jbiddr.Close()

        txt = "update AAPitems set CurrentBid=" & WinningBid & " where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(txt)

    End If

    dr.Close()
    jbiddr.Close()

    Return WinningBid
End Function

''' <summary>
''' Makes sure the bidder has a standing row, then updates it when the new proxy improves on the
''' stored one. It records the bid in AAPbids unless this user already has an equal Bid on the item,
''' and always adds one to TotalBids.
''' </summary>
Public Sub postbid(ByVal ItemID As Object, ByVal UserID As Object, ByVal Bid As Object, ByVal ProxyBid As Object, ByVal Quantity As Object, ByVal WatchThisItem As Object, ByVal SellType As Object)

    Dim jbidexists As Boolean
    Dim txt As String = "select * from AAPItemBids where ItemID=" & ItemID & " and UserID=" & UserID
    Dim jbiddr As SqlDataReader = New ConnectDB().SQLDataReader1(txt)
    
        If Not jbiddr.Read Then

                txt = "insert into AAPitembids (ItemID,UserID,Paid,BidWinner,WatchThisItem) values (" & ItemID & "," & UserID & ",0,0,0)"
                Call New ConnectDB().SQLExecute(txt)

                txt = "select * from AAPItemBids where ItemID=" & ItemID & " and UserID=" & UserID
                jbiddr.Close()
                jbiddr = New ConnectDB().SQLDataReader1(txt)
                jbiddr.Read()


        End If

        ' For auctions, a higher proxy counts as an improvement. For other types, a nonzero proxy
        ' counts when the stored value is 0 or higher than the new one.
        If SellType = "Auction" Then
            jbidexists = CDbl(ProxyBid) > jbiddr("ProxyBid")
        Else
            jbidexists = (CDbl(ProxyBid) <> 0) And ((jbiddr("ProxyBid") = 0) Or (CDbl(ProxyBid) < jbiddr("ProxyBid")))
        End If

        If jbidexists Then 'first bid/can still change the bid.

            txt = "update AAPitembids set Bid=" & Bid & ",ProxyBid=" & ProxyBid & ",Quantity=" & Quantity & ",Posted='" & New ConnectDB().ymd(Now) & "' where ItemID=" & ItemID & " and UserID=" & UserID
            Call New ConnectDB().SQLExecute(txt)

        End If
    
        txt = "select * from AAPbids where Bid=" & Bid & " and ItemID=" & ItemID & " and UserID=" & UserID
        Dim bidexists As SqlDataReader = New ConnectDB().SQLDataReader1(txt)
        If Not bidexists.Read Then

            txt = "insert into AAPbids (ItemID,UserID,Bid,OProxyBid,Quantity,Posted) values (" & ItemID & "," & UserID & "," & Bid & "," & ProxyBid & "," & Quantity & ",'" & New ConnectDB().ymd(Now) & "')"
            Call New ConnectDB().SQLExecute(txt)

        End If

        bidexists.Close()

        ' This runs on every call, including calls where no AAPbids row was added.
        txt = "update AAPitems set TotalBids=TotalBids+1 where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(txt)

    jbiddr.Close()

End Sub

''' <summary>
''' Uses a late-bound comparison and returns the second argument on a tie; min below does the same.
''' </summary>
Public Function max(ByVal a, ByVal b)

    If a > b Then
        Return a
    Else
        Return b
    End If

End Function

Public Function min(ByVal a, ByVal b)

    If a < b Then
        Return a
    Else
        Return b
    End If

End Function

End Class
