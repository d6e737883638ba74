Imports System.Text.RegularExpressions
Imports System.Web
''' <summary>
''' Review storage for auction items. A review is inserted unapproved, and only ApproveReview adds
''' its rating into the item's totals on AAPItems.
''' </summary>
Public Class AAPRatingsDB
    Class ReviewDetails
        Public ReviewID As String
        Public ItemID As String
        Public ReviewTitle As String
        Public Reviewer As String
        Public Rating As String
        Public Review As String
        Public Posted As DateTime
        Public Approved As String
    End Class
    ''' <summary>
    ''' Reads the client address from HttpContext.Current, so this only works during a web request,
    ''' where HttpContext.Current is not Nothing. The review is stored with Approved 0 and a Posted
    ''' value from ConnectDB.ymd. The return value is the SQL text that was run.
    ''' </summary>
    Public Function AddReview(ByVal ItemID As String, ByVal ReviewTitle As String, ByVal Review As String, ByVal Reviewer As String, ByVal Rating As String) As String
        Dim Context As HttpContext = HttpContext.Current
        Dim sSQL As String = "INSERT INTO Reviews (ItemID,ReviewTitle,Review,Reviewer,Rating,IP,Posted,Approved) VALUES (" & CLng(ItemID) & ",'" & Replace(ReviewTitle, "'", "''") & "','" & Replace(Review, "'", "''") & "','" & Replace(Reviewer, "'", "''") & "'," & CLng(Rating) & ",'" & Context.Request.ServerVariables("REMOTE_ADDR").ToString() & "','" & (New ConnectDB).ymd(Now()) & "',0)"
        Call (New ConnectDB).SQLExecute(sSQL)
        AddReview = sSQL
    End Function
    Public Function SaveReview(ByVal ReviewID As String, ByVal ItemID As String, ByVal ReviewTitle As String, ByVal Review As String, ByVal Reviewer As String, ByVal Rating As String, ByVal Approved As Boolean) As String
        ' The Boolean Approved is written as 1 or 0. The return value is the SQL text that was
        ' run.
        Dim sSQL As String = "update Reviews set ReviewTitle='" & Replace(ReviewTitle, "'", "''") & "',ItemID=" & CLng(ItemID) & ",Reviewer='" & Replace(Reviewer, "'", "''") & "',Rating=" & CLng(Rating) & ",Approved=" & If(Approved, "1", "0") & ",Review='" & Replace(Review, "'", "''") & "' where ReviewID=" & CLng(ReviewID)
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)
        SaveReview = sSQL

    End Function
    Public Function ReviewsForApproval(Optional ByVal Sort As String = "Itemname") As DataSet
        ' Sort must be one column name, made of word characters and dots, optionally followed by a
        ' single space and asc or desc. For example, "Rating desc" passes, while "Rating,Posted"
        ' does not match and falls back to Itemname.
        If Sort Is Nothing OrElse Not Regex.IsMatch(Sort, "^[\w\.]+( (asc|desc))?$", RegexOptions.IgnoreCase) Then Sort = "Itemname"
        Dim sSQL As String = "select AAPItems.Itemname,reviews.* from Reviews,AAPItems where AAPItems.Itemid=Reviews.Itemid and  Reviews.approved=0 order by " & Sort
        Dim dB As New ConnectDB
        ReviewsForApproval = dB.SQLdataset(sSQL)
    End Function
    ''' <summary>
    ''' If no review has this ID, all fields stay at their defaults.
    ''' </summary>
    Public Function GetReviewDetails(ByVal ReviewID As String) As ReviewDetails
        Dim dB As New ConnectDB
        Dim Con As SqlClient.SqlConnection = dB.ConnectDB
        Dim sSQL As String = "select * from Reviews where ReviewID=" & CLng(ReviewID)
        dB = New ConnectDB
        Dim Reader As SqlClient.SqlDataReader = dB.SQLDataReader1(sSQL)
        Dim RD As New ReviewDetails
        If Reader.Read Then
            With RD
                .ReviewID = Reader.Item("ReviewID")
                .ItemID = Reader.Item("ItemID")
                .ReviewTitle = Reader.Item("ReviewTitle")
                .Rating = Reader.Item("Rating")
                .Reviewer = Reader.Item("Reviewer")
                .Review = Reader.Item("Review")
                .Posted = Reader.Item("Posted")
                .Approved = Reader.Item("Approved")
            End With
        End If
        Reader.Close()
        GetReviewDetails = RD
    End Function
    ''' <summary>
    ''' Marks the review approved, then reads it back to add 1 to the item's Reviews and add its
    ''' rating to the item's Rating. The item's Rating therefore holds a sum. For example, approved
    ''' ratings 4 and 5 leave Rating 9 and Reviews 2.
    ''' </summary>
    Public Sub ApproveReview(ByVal ReviewID As String)
        Dim sSQL As String = "update Reviews set approved=1 where Reviewid=" & CLng(ReviewID)
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)

        Dim Review As ReviewDetails = GetReviewDetails(ReviewID)

        sSQL = "update AAPItems set Reviews=Reviews+1,Rating=Rating+" & Review.Rating & " where ItemID=" & Review.ItemID
        dB.SQLExecute(sSQL)


    End Sub
    ''' <summary>
    ''' Any nonzero Approved value counts as approved. Results are sorted newest first.
    ''' </summary>
    Public Function GetApprovedReviews(ByVal ItemID As String) As DataSet
        Dim sSQL As String = "select * from Reviews where ItemID=" & CLng(ItemID) & " and not approved=0 order by posted desc"
        Dim dB As New ConnectDB
        Return dB.SQLdataset(sSQL)
    End Function
    Sub Delete(ByVal ReviewID As String)
        Dim sSQL As String = " delete from Reviews where ReviewID=" & CLng(ReviewID)
        Dim dB As New ConnectDB
        dB.SQLExecute(sSQL)
    End Sub

End Class
