Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

' Test helper: the running site's tables (through the SQL Server stand-in) and its mail drop.
Public Module Site

    ' Told apart from the names earlier runs left in the same database.
    Public ReadOnly Run As String = Now.ToString("HHmmss")

    Public ReadOnly RunFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.run"))

    Public Function Rows(ByVal SQL As String, ParamArray Values As Object()) As DataTable
        Using Con As New SqlConnection(System.Configuration.ConfigurationManager.AppSettings("SiteSqlServer"))
            Dim Command As New SqlCommand(SQL, Con)
            For i As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Dim Table As New DataTable
            Call New SqlDataAdapter(Command).Fill(Table)
            Return Table
        End Using
    End Function

    Public Function Value(ByVal SQL As String, ParamArray Values As Object()) As Object
        Dim Table As DataTable = Rows(SQL, Values)
        Return If(Table.Rows.Count = 0, Nothing, Table.Rows(0)(0))
    End Function

    ' An open item listed straight into the table, for the rules' tests; returns its ItemID.
    Public Function NewItem(ByVal SellerID As Integer, ByVal Name As String, Optional ByVal StartPrice As Double = 0, Optional ByVal ReservePrice As Double = 0, Optional ByVal Increment As Double = 1, Optional ByVal BuyItNow As Double = 0, Optional ByVal Quantity As Integer = 1, Optional ByVal EndBid As String = Nothing) As Integer
        Rows("insert into AAPItems (ItemName,ItemDescription,UserID,CategoryID,Approved,Quantity,StartPrice,ReservePrice,IncrementBid,BuyItNow,SellType,StartBid,EndBid) values (@p0,'',@p1,0,1,@p2,@p3,@p4,@p5,@p6,'Auction',@p7,@p8)",
             Name, SellerID, Quantity, StartPrice, ReservePrice, Increment, BuyItNow, Now.ToString("yyyy-MM-dd HH:mm:ss"), If(EndBid, Now.AddDays(7).ToString("yyyy-MM-dd HH:mm:ss")))
        Return CInt(Value("select max(ItemID) from AAPItems"))
    End Function

    ' The mails sent to an address whose text holds the given words, newest last.
    Public Function Mails(ByVal ToAddress As String, ByVal Holding As String) As List(Of String)
        Return Directory.GetFiles(Path.Combine(RunFolder, "mail"), "*.eml").OrderBy(Function(F) File.GetLastWriteTimeUtc(F)).
            Select(Function(F) Mail(F)).Where(Function(M) M.Contains("To: " & ToAddress) AndAlso M.Contains(Holding)).ToList()
    End Function

    ' A mail's headers and its body, decoded from base64 where the mail says so.
    Private Function Mail(ByVal FileName As String) As String
        Dim Message As String = File.ReadAllText(FileName)
        Dim Split As Integer = Message.IndexOf(vbCrLf & vbCrLf)
        If Not Message.Substring(0, Split).Contains("Content-Transfer-Encoding: base64") Then Return Message
        Return Message.Substring(0, Split) & vbCrLf & vbCrLf & Text.Encoding.UTF8.GetString(Convert.FromBase64String(Message.Substring(Split).Trim()))
    End Function

End Module
