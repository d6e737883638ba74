Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Jobs 18 and 19: the category list and the category editor, as the superuser.
Public Class CategoryTests

    ' Adds a category through the editor and returns its CategoryID.
    Friend Shared Function AddCategory(ByVal Host As Browser, ByVal Name As String, Optional ByVal Parent As Integer = 0) As Integer
        ' A parent of 0 opens the editor for a top-level category.
        Host.Open("/tabid/1/ctl/Edit/mid/1/CategoryParent/" & Parent & "/Default.aspx")
        Host.SetField("CategoryName", Name)
        Host.SetField("CategoryDescription", Name & " things")
        Host.Click("cmdUpdate")
        Assert.Contains("Category '" & Name & "' added.", Host.Text)
        ' Taking the largest CategoryID with this name and parent picks the newest category when
        ' tests have added the same name before.
        Return CInt(Site.Value("select max(CategoryID) from AAPCategories where CategoryName=@p0 and CategoryParent=@p1", Name, Parent))
    End Function

    ''' <summary>
    ''' The rename is checked in the form's reloaded field and in the table. An empty name must not
    ''' produce the "added" message or any row with an empty name.
    ''' </summary>
    <Fact>
    Public Sub EditorAddsAndRenamesACategoryAndNeedsAName()
        Dim Host As New Browser("host")
        Dim ID As Integer = AddCategory(Host, "Clocks")
        Host.Open("/tabid/1/ctl/Edit/mid/1/CategoryID/" & ID & "/Default.aspx")
        Assert.Equal("Clocks", Host.Fields.First(Function(F) F.Key.EndsWith("CategoryName")).Value)
        Host.SetField("CategoryName", "Wall clocks")
        Host.Click("cmdUpdate")
        Assert.Contains("Category updated.", Host.Text)
        Assert.Equal("Wall clocks", Site.Value("select CategoryName from AAPCategories where CategoryID=@p0", ID))

        Host.Open("/tabid/1/ctl/Edit/mid/1/Default.aspx")
        Host.Click("cmdUpdate")
        Assert.DoesNotContain("added", Host.Text)
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPCategories where CategoryName=''")))
    End Sub

    <Fact>
    Public Sub EditorWalksTheTreeToChooseTheParent()
        Dim Host As New Browser("host")
        Dim Top As Integer = AddCategory(Host, "Garden")
        Host.Open("/tabid/1/ctl/Edit/mid/1/Default.aspx")
        ' Choosing a category in the SubCategory list and posting it back makes that category the
        ' parent of the next save.
        Host.SetField("SubCategory", CStr(Top))
        Host.PostBack("SubCategory")
        Host.SetField("CategoryName", "Spades")
        Host.Click("cmdUpdate")
        Assert.Equal(Top, CInt(Site.Value("select CategoryParent from AAPCategories where CategoryID=(select max(CategoryID) from AAPCategories where CategoryName='Spades')")))
    End Sub

    ''' <summary>
    ''' Toys has two children, one of which has a child holding an item. Deleting only Toys must
    ''' remove all four categories and the item too.
    ''' </summary>
    <Fact>
    Public Sub ListDeletesCheckedCategoriesWithTheirSubTreeAndItems()
        Dim Host As New Browser("host")
        Dim Top As Integer = AddCategory(Host, "Toys")
        Dim Cars As Integer = AddCategory(Host, "Toy cars", Top)
        Dim Dolls As Integer = AddCategory(Host, "Dolls", Top)
        Dim Rag As Integer = AddCategory(Host, "Rag dolls", Dolls)
        Site.Rows("update AAPItems set CategoryID=@p0 where ItemID=@p1", Rag, Site.NewItem(2, "Rag doll"))
        Host.Open("/tabid/1/ctl/AAPCategories/mid/1/CategoryID/" & Top & "/Default.aspx")
        Assert.Contains("Toy cars", Host.Text)
        Assert.Contains("Dolls", Host.Text)
        Host.Click("AddCategory")
        ' The Add button opens the editor with the listed category as parent, and Cancel returns
        ' to the module's main page.
        Assert.EndsWith("/ctl/Edit/mid/1/CategoryParent/" & Top & "/Default.aspx", Host.Address.AbsolutePath)
        Host.Click("cmdCancel")
        Assert.Equal("/tabid/1/Default.aspx", Host.Address.AbsolutePath)
        Host.Open("/tabid/1/ctl/AAPCategories/mid/1/Default.aspx")
        ' The ">Toys</a>" pattern matches the Toys link cell exactly, so the "Toy cars" row is not
        ' ticked.
        Host.CheckRow(">Toys</a>", "chkDelete")
        Host.Click("DeleteCategory")
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPCategories where CategoryID in (@p0,@p1,@p2,@p3)", Top, Cars, Dolls, Rag)))
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPItems where ItemName='Rag doll'")))
    End Sub

End Class
