Imports System
Imports System.Data.SqlClient
Imports DotNetNuke.Common

Public Class ShowItem

    ''' <summary>
    ''' Wraps the first case-insensitive match of each search term in cDescr in red font tags,
    ''' keeping the original casing.
    ''' </summary>
    Public Function hilight(ByVal cDescr As String, ByVal SearchText As String) As String
        Dim cText() As String
        Dim nStart, nCounter As Integer
        Dim cExist, cSearch As String
        ' A search that starts with a quote is read as comma-separated phrases. Otherwise each
        ' space-separated word is a term.
        If Left(SearchText, 1) = """" Then
            cText = Split(SearchText, ",")
        Else
            cText = Split(SearchText, " ")
        End If
        For nCounter = 0 To UBound(cText)
            cSearch = Replace(LCase(cText(nCounter)), "+", " ")
            If Left(cSearch, 1) = """" Then
                ' A "+" in a term stands for a space. A leading quote and the term's last
                ' character are dropped, so "red car" in quotes becomes red car.
                cSearch = Mid(cSearch, 2, Math.Max(cSearch.Length - 2, 0))
            End If
            ' Recomputed on every pass so that match positions line up with the text, including
            ' markers inserted for earlier terms.
            cExist = LCase(cDescr)
            nStart = InStr(cExist, cSearch)
            If nStart > 0 Then
                ' Chr(0) and Chr(1) mark the match instead of tags, so later terms cannot match
                ' inside inserted HTML. "Red Car" searched with "car" ends as "Red <font
                ' color=Red>Car</font>".
                cDescr = Mid(cDescr, 1, nStart - 1) & Chr(0) & Mid(cDescr, nStart, Len(cSearch)) & Chr(1) & Mid(cDescr, nStart + Len(cSearch))
            End If
        Next nCounter
        If cDescr <> "" Then
            cDescr = Replace(cDescr, Chr(0), "<font color=Red>")
            cDescr = Replace(cDescr, Chr(1), "</font>")
        Else
            cDescr = ""
        End If
        hilight = cDescr
    End Function

    Public Function ShowTitle(ByVal Title As String, ByVal IsBold As Boolean) As String

        If IsBold Then
            ShowTitle = "<b>" & Title & "</b>"
        Else
            ShowTitle = Title
        End If

    End Function

    Public Function ShowThumb(ByVal ID As String, ByVal ItemURL As String) As String
        Dim sItem As String
        Dim FileArr As Array
        ShowThumb = ""

        If Not IsDBNull(ItemURL) Then
            If ItemURL <> "" Then
                ' Only the first semicolon-separated file is used, with "Thumb.JPG" appended to
                ' its name under AuctionPictures/ID.
                FileArr = Split(ItemURL, ";")
                Dim h As New HTMLEmail
                sItem = "<img src='" & h.GetSiteURL("") & "/AuctionPictures/" & ID & "/"
                ShowThumb = sItem & FileArr(0) & "Thumb.JPG' border=0>"
            End If
        End If

    End Function

    Public Function ShowBids(ByVal NoOfBids As Integer, ByVal BuyItNow As Double) As String

        ' A positive BuyItNow price takes precedence over the bid count.
        If BuyItNow > 0 Then
            ShowBids = "Buy It Now"
        Else
            ShowBids = "Bids " + NoOfBids.ToString
        End If

    End Function

    Public Function ShowCurrentBid(ByVal CurrentBid As Double, ByVal BuyItNow As Double) As String

        ' Same rule as ShowBids. The chosen amount is shown with the host currency and two
        ' decimals.
        If BuyItNow > 0 Then
            Dim h As New ConnectDB
            ShowCurrentBid = h.formatcurrency(BuyItNow)
        Else
            Dim h As New ConnectDB
            ShowCurrentBid = h.formatcurrency(CurrentBid)
        End If

    End Function


End Class
