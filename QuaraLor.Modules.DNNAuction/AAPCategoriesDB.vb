Imports System.Data.SqlClient
''' <summary>
''' Category tree stored in AAPcategories, where each row points at its parent through
''' CategoryParent and the root level uses parent 0. Every ID is passed through CLng before going
''' into SQL text, so an ID string that is not numeric throws before any query runs.
''' </summary>
Public Class AAPCategoriesDB
    Public Class CategoryDetails
        Public CategoryID As String
        Public CategoryName As String
        Public CategoryParent As String
        Public CategoryDescription As String
    End Class

    ''' <summary>
    ''' Appends the category as a query string to the current page URL from DotNetNuke, so it
    ''' assumes NavigateURL returns a URL without its own query string.
    ''' </summary>
    Public Function NavigateCategoryURL(ByVal CategoryID As String) As String
        Dim sPage As String = DotNetNuke.Common.Globals.NavigateURL()
        NavigateCategoryURL = sPage & "?CategoryID=" & CategoryID
    End Function

    ''' <summary>
    ''' Adds 1 to ItemCtr for this category and then for each ancestor in turn, by recursing on the
    ''' row's CategoryParent until it reaches "0". For example, an item in category 12 (parent 5,
    ''' whose parent is 0) raises 12, then 5, and the call with "0" returns at once. Each level
    ''' keeps its own connection open until the levels above it return.
    ''' </summary>
    Public Sub AddItemCtr(ByVal CategoryID As String)
        If CategoryID = "0" Then Exit Sub

        Dim sSQL As String = "update AAPcategories set ItemCtr=ItemCtr+1 where CategoryID=" & CLng(CategoryID)
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)

        Dim Cmd As SqlCommand
        Dim Con As SqlConnection
        Dim Reader As SqlDataReader
        sSQL = "select CategoryParent from AAPcategories where CategoryID=" & CLng(CategoryID)
        dB = New ConnectDB
        Con = dB.ConnectDB
        Con.Open()
        Cmd = New SqlCommand(sSQL, Con)
        Reader = Cmd.ExecuteReader()

        If Reader.Read Then
            ' The parent value comes back as an object and is converted to the String parameter
            ' when passed in.
            AddItemCtr(Reader.Item("CategoryParent"))
        End If
        Reader.Close()
        Con.Close()
    End Sub
    ''' <summary>
    ''' Deletes depth first: each child category is removed through this same method before the
    ''' category itself, then the item rows filed directly under this category are deleted.
    ''' </summary>
    Public Sub DeleteCategory(ByVal CategoryID As String)
        Dim Cmd As SqlCommand
        Dim Con As SqlConnection
        Dim Reader As SqlDataReader
        Dim sSQL As String = "select * from AAPcategories where categoryparent=" & CLng(CategoryID)
        Dim dB As New ConnectDB
        Con = dB.ConnectDB
        Con.Open()
        Cmd = New SqlCommand(sSQL, Con)
        Reader = Cmd.ExecuteReader()

        While Reader.Read : DeleteCategory(Reader.Item("CategoryID")) : End While
        ' The reader and connection close only after all children are gone, so the parent's own
        ' delete runs on new ConnectDB instances.
        Reader.Close()
        Con.Close()

        sSQL = "delete from AAPcategories where categoryid=" & CLng(CategoryID)
        dB = New ConnectDB
        dB.SQLExecute(sSQL)

        sSQL = "delete from AAPItems where categoryid=" & CLng(CategoryID)
        dB = New ConnectDB
        dB.SQLExecute(sSQL)
    End Sub

    ''' <summary>
    ''' Rebuilds every ItemCtr from nothing: all counters are set to 0, then each approved item
    ''' calls AddItemCtr on its CategoryID. Each category ends up counting the approved items in
    ''' itself and in all of its descendants.
    ''' </summary>
    Public Sub RecomputecategoryItemctr()
        Dim Reader As SqlDataReader
        Dim Cmd As SqlCommand
        Dim Con As SqlConnection
        Dim sSQL As String = "update AAPcategories set Itemctr=0"
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)

        dB = New ConnectDB
        Con = dB.ConnectDB
        Con.Open()
        sSQL = "select * from AAPItems where approved<>0"
        Cmd = New SqlCommand(sSQL, Con)
        Reader = Cmd.ExecuteReader()
        Do While Reader.Read
            AddItemCtr(Reader.Item("CategoryID"))
        Loop
        Con.Close()
    End Sub

    ''' <summary>
    ''' Returns "" when no category has this ID.
    ''' </summary>
    Public Function CategoryName(ByVal CategoryID As String) As String
        Dim dB As New ConnectDB
        Dim Con As SqlConnection = dB.ConnectDB
        Dim sSQL As String = "select CategoryName from AAPCategories where CategoryID=" & CLng(CategoryID)
        Con.Open()
        Dim Cmd As SqlCommand = New SqlCommand(sSQL, Con)
        Dim Reader As SqlDataReader = Cmd.ExecuteReader()
        Dim s As String
        If Reader.Read Then
            s = Reader.Item("CategoryName")
        Else
            s = ""
        End If
        Reader.Close()
        Con.Close()
        CategoryName = s
    End Function
    ''' <summary>
    ''' Builds a path from the root down, recursing to the parent first and then appending this
    ''' category's name with " &gt; ". Example: 7 "Coins" under 3 "Collectibles" under 0 gives
    ''' "Collectibles &gt; Coins &gt; ", with the separator also after the last name. An ID with no
    ''' row ends the chain with "".
    ''' </summary>
    Function GetFullCategoryName(ByVal CategoryID As String) As String
        If CategoryID = "0" Then
            GetFullCategoryName = ""
        Else
            Dim sSql As String = "select CategoryParent,CategoryName from AAPcategories where CategoryID=" & CLng(CategoryID)
            Dim dB As New ConnectDB
            Dim Ds As DataSet = dB.SQLdataset(sSql)
            Dim s As String = ""
            If Ds.Tables(0).DefaultView.Count > 0 Then
                Dim CategoryParent As Object = Ds.Tables(0).Rows(0).Item("CategoryParent")
                Dim sCat As String = Trim(Ds.Tables(0).Rows(0).Item("CategoryName"))
                s &= sCat & " > "
                GetFullCategoryName = GetFullCategoryName(CategoryParent) & s
            Else
                GetFullCategoryName = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Builds an HTML breadcrumb by recursing up to the root and appending a link for each level on
    ''' the way back down. The root, or an ID with no row, yields the link to category 0 with the
    ''' MainName text, so the output always starts with that link.
    ''' </summary>
    Public Function GetCategoryName(ByVal CategoryID As String, ByVal DefaultASP As String, ByVal Admin As Boolean, Optional ByVal MainName As String = "Main") As String
        If Not CategoryID = "0" Then
            Dim sSql As String = "select CategoryParent,CategoryName from AAPcategories where CategoryID=" & CLng(CategoryID)
            Dim dB As New ConnectDB
            Dim Ds As DataSet = dB.SQLdataset(sSql)
            Dim s As String = ""
            If Ds.Tables(0).DefaultView.Count > 0 Then
                Dim CategoryParent As Object = Ds.Tables(0).Rows(0).Item("CategoryParent")
                Dim sCat As String = Trim(Ds.Tables(0).Rows(0).Item("CategoryName"))
                ' Each level is written as "&gt" followed by a link that uses the MenuSelected
                ' class.
                s &= " &gt<a class=Menuselected href='" & NavigateCategoryURL(CategoryID) & "'>" & sCat & "</a>"
                GetCategoryName = GetCategoryName(CategoryParent, DefaultASP, Admin) & s
            Else
                GetCategoryName = "<a href='" & NavigateCategoryURL(0) & "'>" & MainName & "</a>"
            End If
        Else
            GetCategoryName = "<a href='" & NavigateCategoryURL(0) & "'>" & MainName & "</a>"
        End If
    End Function
    ''' <summary>
    ''' Returns the direct children of a category as HTML links sorted by name and joined by Deli.
    ''' An empty ID is treated as the root, 0.
    ''' </summary>
    Public Function GetCategoryChildren(ByVal CategoryID As String, ByVal DefaultASP As String, ByVal Admin As String, Optional ByVal Deli As String = "<br>", Optional ByVal MaxSubCat As Integer = 0) As String
        Dim dB As New ConnectDB
        Dim Con As SqlConnection = dB.ConnectDB
        If CategoryID = "" Then CategoryID = "0"
        Dim sSQL As String = "select * from AAPcategories where categoryParent=" & CLng(CategoryID) & " order by categoryname"
        dB = New ConnectDB
        Dim Reader As SqlDataReader = dB.SQLDataReader1(sSQL)
        Dim Ctr As Integer
        Dim UpRow As String
        Dim sCategoryName As String
        Dim ItemCount As String
        Ctr = 0
        UpRow = ""
        Do While Reader.Read
            Ctr += 1
            ' The item count in brackets is shown only when ItemCtr is above 0.
            If Reader.Item("Itemctr") > 0 Then ItemCount = " (" & Reader.Item("Itemctr").ToString & ")" Else ItemCount = ""
            sCategoryName = Trim(Reader.Item("CategoryName"))
            ' Rows whose name is blank after trimming produce no link, but they still count toward
            ' MaxSubCat.
            If sCategoryName <> "" Then
                If Admin Then
                    UpRow += "<a HREF='admindefault.aspx?DeleteCategoryID=" & Reader.Item("CategoryID") & "' LANGUAGE=""JAVASCRIPT"" OnClick=""return window.confirm('Delete category?');""><img border=0 src=images/deleteicon.gif></a>"
                    UpRow += "<a href='categoryaddedit.aspx?categoryid=" & Reader.Item("CategoryID") & "' ><img border=0 src=images/edit.gif></a>"
                End If
                ' "&CategoryID=" is appended directly to DefaultASP, so the caller must pass a URL
                ' that already has a query string.
                UpRow += "<a class=MenuUnselected  href='" & DefaultASP & "&CategoryID=" & Reader.Item("CategoryID") & "'>" & sCategoryName & ItemCount & "</a>" & Deli
            End If
            ' Ctr is at least 1 when it is checked, so a MaxSubCat of 0 never stops the loop and
            ' every child is listed.
            If MaxSubCat = Ctr Then Exit Do
        Loop
        ' Strips the delimiter left after the last link. With Deli "<br>", the last 4 characters
        ' are removed.
        If UpRow.Length > 0 Then UpRow = Left(UpRow, UpRow.Length - Deli.Length)
        Reader.Close()
        GetCategoryChildren = UpRow
    End Function


    ''' <summary>
    ''' When no row matches, the returned object keeps all its fields as Nothing, and callers test
    ''' CategoryParent against Nothing to detect this.
    ''' </summary>
    Function GetCategoryDetails(ByVal CategoryID As String) As CategoryDetails
        If CategoryID = "" Then CategoryID = "0"
        Dim dB As New ConnectDB
        Dim Con As SqlConnection = dB.ConnectDB
        Dim sSQL As String = "select * from AAPCategories where CategoryID=" & CLng(CategoryID)
        dB = New ConnectDB
        Dim Ds As DataSet = dB.SQLdataset(sSQL)
        Dim cDet As New CategoryDetails
        If Ds.Tables(0).DefaultView.Count > 0 Then
            With Ds.Tables(0).Rows(0)
                cDet.CategoryID = .Item("CategoryID")
                cDet.CategoryName = .Item("CategoryName")
                cDet.CategoryParent = .Item("CategoryParent")
                cDet.CategoryDescription = .Item("CategoryDescription").ToString
            End With
        End If
        GetCategoryDetails = cDet
    End Function
    ''' <summary>
    ''' New categories start with ItemCtr 0 and AllowPosting 0. Single quotes in the text fields are
    ''' doubled to keep the SQL literals intact. The parent is stored as a quoted value, and an
    ''' empty parent becomes the root, "0".
    ''' </summary>
    Sub AddCategory(ByVal CategoryName As String, ByVal CategoryParent As String, ByVal CategoryDescription As String, ByVal DMOZCategory As String)
        If CategoryParent = "" Then CategoryParent = "0"
        Dim sSQL As String = "INSERT INTO AAPCategories (CategoryName,CategoryParent,CategoryDescription,ItemCtr,AllowPosting) VALUES ('" & Replace(CategoryName, "'", "''") & "','" & Replace(CategoryParent, "'", "''") & "','" & Replace(CategoryDescription, "'", "''") & "',0,0)"
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)
    End Sub
    Sub SaveCategory(ByVal CategoryID As String, ByVal CategoryName As String, ByVal CategoryParent As String, ByVal CategoryDescription As String, ByVal DMOZCategory As String)
        ' Name and description are passed through ConnectDB.HTMLEncode before their quotes are
        ' doubled.
        Dim sSQL As String = "update AAPCategories set CategoryName='" & Replace((New ConnectDB).HTMLEncode(CategoryName), "'", "''") & "',CategoryParent=" & CLng(CategoryParent) & ",CategoryDescription='" & Replace((New ConnectDB).HTMLEncode(CategoryDescription), "'", "''") & "' where CategoryID=" & CLng(CategoryID)
        Call (New ConnectDB).SQLExecute(sSQL)
    End Sub
    ''' <summary>
    ''' Returns this category's children sorted by name, followed by two added rows: one for the
    ''' category itself and, when it exists, one for its parent with the name prefixed by "*". The
    ''' added rows come after the sorted ones.
    ''' </summary>
    Function GetParentCategory(ByVal categoryid As String) As DataSet
        If categoryid = "" Then categoryid = "0"
        Dim Cat As CategoryDetails = GetCategoryDetails(categoryid)
        Dim CategoryParent As String = Cat.CategoryParent
        Dim sSQL As String = "select * from AAPCategories where CategoryParent=" & CLng(categoryid) & " order by CategoryName"
        Dim dB As New ConnectDB
        Dim Ds As DataSet = dB.SQLdataset(sSQL)
        Dim Dr As DataRow
        Dr = Ds.Tables(0).NewRow()
        Dr("CategoryID") = categoryid
        Dr("CategoryName") = CategoryName(categoryid)
        Ds.Tables(0).Rows.Add(Dr)
        ' CategoryParent is Nothing only when GetCategoryDetails found no row, and in that case no
        ' parent row is added.
        If Not Nothing Is CategoryParent Then
            Dr = Ds.Tables(0).NewRow()
            Dr("CategoryID") = CategoryParent
            Dr("CategoryName") = "*" & CategoryName(CategoryParent)
            Ds.Tables(0).Rows.Add(Dr)
        End If
        GetParentCategory = Ds
    End Function

    Function GetCategories(ByVal CategoryParent As String) As DataSet
        Dim sSQL As String = "select * from AAPcategories where CategoryParent=" & CLng(CategoryParent) & " order by CategoryName"
        Dim dB As New ConnectDB
        Dim Ds As DataSet = dB.SQLdataset(sSQL)
        GetCategories = Ds
    End Function
    ''' <summary>
    ''' Unlike the ItemCtr column, the count here comes from CountItemsinCategory. It covers only
    ''' items linked to this exact category through AAPItemCats whose bidding has not ended, with no
    ''' auction-type filter.
    ''' </summary>
    Public Function GetCategoriesWithItems(ByVal CategoryParent As String) As DataTable
        '' categoryName/Itemcount
        Dim sSQL As String = "select CategoryID,CategoryName from AAPcategories where CategoryParent=" & CLng(CategoryParent) & " order by CategoryName"
        Dim dB As New ConnectDB
        Dim Reader As SqlDataReader = dB.SQLDataReader1(sSQL)
        Dim Dt As New Data.DataTable
        Dt.Columns.Add(New DataColumn("CategoryID", GetType(Integer)))
        Dt.Columns.Add(New DataColumn("CategoryName", GetType(String)))
        Dt.Columns.Add(New DataColumn("ItemCount", GetType(Integer)))
        Dim Dr As DataRow
        Do While Reader.Read
            Dr = Dt.NewRow()
            ' The columns are filled by position in the order they were added: ID, name, count.
            Dr(0) = Reader.Item("CategoryID")
            Dr(1) = Reader.Item("CategoryName")
            Dr(2) = CountItemsinCategory(Reader.Item("CategoryID"), "")
            Dt.Rows.Add(Dr)
        Loop
        Reader.Close()
        GetCategoriesWithItems = Dt

    End Function

    ''' <summary>
    ''' AuctionType "Buy Now" keeps items with BuyItNow above 0, and "Auction" keeps those with
    ''' BuyItNow equal to 0. Any other value, including "", applies no filter. Items count only
    ''' while EndBid is on or after the date string produced by ConnectDB.ymd for the current time.
    ''' </summary>
    Public Function CountItemsinCategory(ByVal CategoryID As Integer, ByVal AuctionType As String) As Integer
        CountItemsinCategory = 0
        Dim sSQL As String
        Dim Reader As SqlDataReader
        Dim Where As String = ""
        If AuctionType = "Buy Now" Then
            Where = " and BuyItNow>0 "
        End If
        If AuctionType = "Auction" Then
            Where = " and BuyItNow=0 "
        End If

        sSQL = "select count(AAPItems.ItemID) as ItemCount from AAPItems,AAPItemCats where AAPItems.ItemID=AAPItemCats.ItemID and AAPItemCats.CategoryID=" & CategoryID & " and EndBid>='" & (New ConnectDB).ymd(Now()) & "'" & Where
        Reader = (New ConnectDB).SQLDataReader1(sSQL)
        If Reader.Read Then
            ' Stays at 0 when the query returns no row.
            If Reader.Item("ItemCount") > 0 Then CountItemsinCategory = Reader.Item("ItemCount")
        End If
        Reader.Close()
    End Function
End Class
