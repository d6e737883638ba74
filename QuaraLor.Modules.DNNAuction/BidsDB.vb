Imports System.Data.SqlClient

Public Class BidsDB

    ' Deletes one bid; the bidder's standing on the item (AAPItemBids) keeps the highest maximum
    ' bid left, or goes with the last one, so the winners can be recomputed from what remains.
    Public Sub Delete(ByVal BidID As Integer)
        Dim Con As SqlConnection = New ConnectDB().ConnectDB()
        Dim Cmd As New SqlCommand("delete from AAPItemBids where exists (select * from AAPBids where BidID=@BidID and AAPBids.ItemID=AAPItemBids.ItemID and AAPBids.UserID=AAPItemBids.UserID) " &
            "and not exists (select * from AAPBids where BidID<>@BidID and AAPBids.ItemID=AAPItemBids.ItemID and AAPBids.UserID=AAPItemBids.UserID); " &
            "update AAPItemBids set ProxyBid=(select max(OProxyBid) from AAPBids where BidID<>@BidID and AAPBids.ItemID=AAPItemBids.ItemID and AAPBids.UserID=AAPItemBids.UserID) " &
            "where exists (select * from AAPBids where BidID=@BidID and AAPBids.ItemID=AAPItemBids.ItemID and AAPBids.UserID=AAPItemBids.UserID); " &
            "delete from AAPBids where BidID=@BidID", Con)
        Cmd.Parameters.AddWithValue("@BidID", BidID)
        Con.Open()
        Cmd.ExecuteNonQuery()
        Con.Close()
    End Sub

End Class
