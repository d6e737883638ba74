Imports Xunit

' Library jobs that need no site: ShowItem (25) and InputFunctions.GetArrayList (26).
Public Class LibraryTests

    <Fact>
    Public Sub ShowItemMarksSearchWordsTitleBidsAndPrice()
        Dim Show As New ShowItem
        Assert.Equal("Old <font color=Red>Camera</font> lens", Show.hilight("Old Camera lens", "camera"))
        Assert.Equal("<b>Lamp</b>", Show.ShowTitle("Lamp", True))
        Assert.Equal("Lamp", Show.ShowTitle("Lamp", False))
        Assert.Equal("Bids 3", Show.ShowBids(3, 0))
        Assert.Equal("Buy It Now", Show.ShowBids(3, 12.5))
        Assert.Equal("USD 12.50", Show.ShowCurrentBid(4, 12.5))
        Assert.Equal("USD 4.00", Show.ShowCurrentBid(4, 0))
    End Sub

    <Fact>
    Public Sub HilightTakesEachWordOrAQuotedPhrase()
        Dim Show As New ShowItem
        Assert.Equal("<font color=Red>red</font> <font color=Red>bike</font>", Show.hilight("red bike", "bike red"))
        Assert.Equal("a <font color=Red>red bike</font>", Show.hilight("a red bike", """red bike"""))
        Assert.Equal("plain", Show.hilight("plain", "none"))
    End Sub

    <Fact>
    Public Sub GetArrayListSplitsACommaList()
        Dim List As ArrayList = New InputFunctions().GetArrayList("1,22,,3")
        Assert.Equal(New Object() {"1", "22", "", "3"}, List.ToArray())
    End Sub

End Class
