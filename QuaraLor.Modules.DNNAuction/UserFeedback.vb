Imports System.Data.SqlClient
Imports DotNetNuke.Framework.Providers

''' <summary>
''' Reads and records ratings that users give one another, and keeps the per-user counts in AAPUsers
''' in step with the posted rows of AAPRatings.
''' </summary>
Public Class UserFeedback

    ''' <summary>
    ''' Gives a command whose connection is already open, with each {ObjectQualifier} in the SQL
    ''' replaced by the data provider's objectQualifier attribute. An underscore is added when the
    ''' attribute lacks one, so "dnn" turns {ObjectQualifier}Users into dnn_Users, and an empty
    ''' qualifier leaves plain Users. The caller must close the connection.
    ''' </summary>
    Private Function Command(ByVal SQL As String) As SqlCommand
        Dim objProviderConfiguration As ProviderConfiguration = ProviderConfiguration.GetProviderConfiguration("data")
        Dim objProvider As Provider = CType(objProviderConfiguration.Providers(objProviderConfiguration.DefaultProvider), Provider)
        Dim ObjectQualifier As String = objProvider.Attributes("objectQualifier")
        If ObjectQualifier <> "" And ObjectQualifier.EndsWith("_") = False Then
            ObjectQualifier += "_"
        End If
        Command = New SqlCommand(SQL.Replace("{ObjectQualifier}", ObjectQualifier), New ConnectDB().ConnectDB())
        Command.Connection.Open()
    End Function

    Private Function UserReader(ByVal SQL As String, ByVal UserID As Integer) As SqlDataReader
        Dim Cmd As SqlCommand = Command(SQL)
        Cmd.Parameters.AddWithValue("@UserID", UserID)
        ' CloseConnection ties the connection to the reader, so a caller that closes the reader
        ' from a public Get method also closes the connection.
        UserReader = Cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    Public Function GetUserFeedback(ByVal UserID As Integer) As SqlDataReader
        GetUserFeedback = UserReader("select AAPUsers.*,Username from AAPUsers,{ObjectQualifier}Users where AAPUsers.UserID={ObjectQualifier}Users.UserID and AAPUsers.UserID=@UserID", UserID)
    End Function

    ' Newest first unless a grid column's sort expression ("Posted", "Score desc"...) is given.
    Public Function GetUserFeedbacks(ByVal UserID As Integer, Optional ByVal SortBy As String = "") As SqlDataReader
        If SortBy = "" Then SortBy = "Posted desc"
        ' Every character other than letters, digits, underscore, whitespace, comma and period is
        ' stripped before the sort text goes after ORDER BY, so "Score (desc)" becomes "Score
        ' desc". Only rows with a Posted date count as given feedback.
        GetUserFeedbacks = UserReader("select RatingID,AAPRatings.ItemID,Score,Comments,Posted,Username from AAPRatings,{ObjectQualifier}Users where AAPRatings.UserID={ObjectQualifier}Users.UserID and RatedUserID=@UserID and Posted is not null order by " & System.Text.RegularExpressions.Regex.Replace(SortBy, "[^\w\s,\.]", ""), UserID)
    End Function

    Public Function GetRateOthers(ByVal UserID As Integer) As SqlDataReader
        ' A null Posted marks a rating that UserID still owes. Each row comes with the item and
        ' the user to be rated, oldest RatingID first.
        GetRateOthers = UserReader("select RatingID,AAPRatings.ItemID,ItemName,Score,Comments,Username from AAPRatings,AAPItems,{ObjectQualifier}Users where AAPRatings.ItemID=AAPItems.ItemID and AAPRatings.RatedUserID={ObjectQualifier}Users.UserID and AAPRatings.UserID=@UserID and Posted is null order by RatingID", UserID)
    End Function

    Public Sub Update(ByVal RatingID As Integer, ByVal Score As Integer, ByVal Comment As String)
        Dim Cmd As SqlCommand = Command("update AAPRatings set Score=@Score,Comments=@Comments,Posted=@Posted where RatingID=@RatingID")
        Cmd.Parameters.AddWithValue("@Score", Score)
        Cmd.Parameters.AddWithValue("@Comments", Comment)
        ' Setting Posted moves the row out of GetRateOthers and into the rated user's
        ' GetUserFeedbacks.
        Cmd.Parameters.AddWithValue("@Posted", New ConnectDB().ymd(Now))
        Cmd.Parameters.AddWithValue("@RatingID", RatingID)
        Cmd.ExecuteNonQuery()

        ' {0} is filled with the score 1, 0 or -1. The unique form counts distinct raters, so
        ' ratings from users 7, 7 and 9, all scored 1, give TotalPositives 3 but UniquePositives
        ' 2. No unique count is kept for neutrals.
        Dim Totals As String = "(select count(*) from AAPRatings where RatedUserID=AAPUsers.UserID and Posted is not null and Score={0})"
        Dim UniqueTotals As String = "(select count(distinct UserID) from AAPRatings where RatedUserID=AAPUsers.UserID and Posted is not null and Score={0})"
        ' This reuses Cmd and its @RatingID parameter to find the rated user. It must run after
        ' the first update so that the score just posted is counted.
        Cmd.CommandText = "update AAPUsers set TotalPositives=" & String.Format(Totals, 1) & ",TotalNeutrals=" & String.Format(Totals, 0) & ",TotalNegatives=" & String.Format(Totals, -1) & _
            ",UniquePositives=" & String.Format(UniqueTotals, 1) & ",UniqueNegatives=" & String.Format(UniqueTotals, -1) & _
            " where UserID=(select RatedUserID from AAPRatings where RatingID=@RatingID)"
        Cmd.ExecuteNonQuery()
        Cmd.Connection.Close()
    End Sub

End Class
