Imports System.Data.SqlClient

Public Class BidsDB

    Public Sub Delete(ByVal BidID As Integer)
        Dim Con As SqlConnection = New ConnectDB().ConnectDB()
        Dim Cmd As New SqlCommand("delete from AAPBids where BidID=@BidID", Con)
        Cmd.Parameters.AddWithValue("@BidID", BidID)
        Con.Open()
        Cmd.ExecuteNonQuery()
        Con.Close()
    End Sub

End Class
