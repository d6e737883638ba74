Imports System.Drawing
Imports System.IO
Imports Xunit

' Jobs 12 and 13: selling an item with pictures, then editing, relisting and deleting it.
Public Class SellingTests

    ' A picture as a browser would upload it, drawn for the test.
    Friend Shared Function Picture(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer) As String
        ' Saved in the temp folder under the given name, so the upload carries that name; a later
        ' call with the same name overwrites it.
        Dim FileName As String = Path.Combine(Path.GetTempPath(), Name)
        ' A blank bitmap is enough, as only its size matters to the thumbnail checks.
        Using Bmp As New Bitmap(Width, Height)
            Bmp.Save(FileName, Imaging.ImageFormat.Png)
        End Using
        Return FileName
    End Function

    ' Lists an item through the Sell screen in one category, found under Parent, and returns its ItemID.
    Friend Shared Function Sell(ByVal Seller As Browser, ByVal Name As String, ByVal CategoryID As Integer, Optional ByVal StartPrice As String = "0", Optional ByVal BuyItNow As String = "0", Optional ByVal Featured As Boolean = False, Optional ByVal Pictures As String() = Nothing, Optional ByVal Gallery As Boolean = False, Optional ByVal Parent As Integer = 0) As Integer
        Seller.Open("/tabid/1/ctl/AAPItemAddEdit/mid/1/Default.aspx")
        ' Choosing a parent posts back so that lstSubCat is filled with that parent's children
        ' before one is picked.
        If Parent <> 0 Then
            Seller.SetField("SubCategory", CStr(Parent))
            Seller.PostBack("SubCategory")
        End If
        Seller.SetField("lstSubCat", CStr(CategoryID))
        Seller.Click("cmdAddCat")
        Seller.SetField("ItemName", Name)
        Seller.SetField("ItemDescription", "A fine " & Name)
        Seller.SetField("StartPrice", StartPrice)
        Seller.SetField("BuyItNow", BuyItNow)
        Seller.Check("PaymentMethod1")
        If Featured Then Seller.Check("Featured")
        If Gallery Then Seller.Check("Gallery")
        ' If() lets Nothing mean no pictures; the inputs are named File1, File2 and so on, in the
        ' array's order.
        For i As Integer = 1 To If(Pictures, {}).Length
            Seller.Attach("File" & i, Pictures(i - 1))
        Next
        Seller.Click("cmdUpdate")
        ' The newest item with this name is taken, so names reused by other tests still give the
        ' item just made.
        Dim ID As Integer = CInt(Site.Value("select max(ItemID) from AAPItems where ItemName=@p0", Name))
        ' The page after a listing must link to the new item's details page, which proves the save
        ' went through.
        Assert.Contains("/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/" & ID & "/Default.aspx", Seller.Page)
        Return ID
    End Function

    <Fact>
    Public Sub SellListsAnItemWithPictureThumbnailAndCategory()
        Dim Seller As New Browser("seller")
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Lamps")
        Dim ID As Integer = Sell(Seller, "Brass lamp", Cat, "10", Pictures:={Picture("lamp.png", 400, 300)})
        Assert.Contains("Your item is listed", Seller.Text)
        Dim Item As DataRow = Site.Rows("select * from AAPItems where ItemID=@p0", ID).Rows(0)
        ' ItemURL lists picture names, each followed by a semicolon.
        Assert.Equal("lamp.png;", Item("ItemURL"))
        Assert.Equal(2, CInt(Item("UserID")))
        ' The first payment box is stored as "PayPal" with a trailing comma.
        Assert.Equal("PayPal,", Item("Payment"))
        Assert.Equal(Cat, CInt(Site.Value("select CategoryID from AAPItemCats where ItemID=@p0", ID)))
        Using Thumb As Image = Image.FromFile(Path.Combine(Site.RunFolder, "site/AuctionPictures/" & ID & "/lamp.pngThumb.JPG"))
            ' The 400x300 picture must give a 200x150 thumbnail, keeping its 4:3 shape.
            Assert.Equal(New Size(200, 150), Thumb.Size)
        End Using

        ' A file that is not a picture is left out, and the item is listed without it.
        Dim Notes As String = Path.Combine(Path.GetTempPath(), "notes.txt")
        File.WriteAllText(Notes, "Not a picture")
        ' The text file is dropped: nothing is stored for it and ItemURL stays NULL.
        Dim Plain As Integer = Sell(Seller, "Plain lamp", Cat, Pictures:={Notes})
        Assert.False(File.Exists(Path.Combine(Site.RunFolder, "site/AuctionPictures/" & Plain & "/notes.txt")))
        Assert.True(IsDBNull(Site.Value("select ItemURL from AAPItems where ItemID=@p0", Plain)))
    End Sub

    <Fact>
    Public Sub SellWithoutACategoryIsRefused()
        Dim Seller As New Browser("seller")
        Seller.Open("/tabid/1/ctl/AAPItemAddEdit/mid/1/Default.aspx")
        Seller.SetField("ItemName", "Nowhere chair")
        Seller.Click("cmdUpdate")
        ' Saving without a category must show the message and write no item.
        Assert.Contains("Please select a category", Seller.Text)
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPItems where ItemName='Nowhere chair'")))
    End Sub

    <Fact>
    Public Sub EditRelistAndDeleteAnOwnItem()
        Dim Seller As New Browser("seller")
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Vases")
        Dim ID As Integer = Sell(Seller, "Blue vase", Cat, Pictures:={Picture("vase.png", 50, 80)})

        Seller.Open("/tabid/1/ctl/AAPItemAddEdit/mid/1/ItemID/" & ID & "/Default.aspx")
        Assert.Contains("Blue vase", Seller.Page)
        Seller.SetField("ItemName", "Green vase")
        Seller.Click("cmdUpdate")
        Assert.Equal("Green vase", Site.Value("select ItemName from AAPItems where ItemID=@p0", ID))

        ' Relisting opens a copy of the item under a new ItemID.
        Seller.Open("/tabid/1/ctl/AAPItemAddEdit/mid/1/RelistID/" & ID & "/Default.aspx")
        ' The browser's refresh of the page it was left on lists no second copy.
        Seller.Open(Seller.Address.PathAndQuery)
        Assert.Equal(2, CInt(Site.Value("select count(*) from AAPItems where ItemName='Green vase'")))
        Dim Relisted As Integer = CInt(Site.Value("select max(ItemID) from AAPItems where ItemName='Green vase'"))
        Assert.NotEqual(ID, Relisted)
        ' The copy gets its own picture folder with the thumbnail in it.
        Assert.True(File.Exists(Path.Combine(Site.RunFolder, "site/AuctionPictures/" & Relisted & "/vase.pngThumb.JPG")))

        Seller.Open("/tabid/1/ctl/AAPItemAddEdit/mid/1/ItemID/" & ID & "/Default.aspx")
        ' Delete from the edit screen must remove the item's row.
        Seller.Click("cmdDelete")
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPItems where ItemID=@p0", ID)))
    End Sub

End Class
