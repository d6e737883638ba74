' Stands in for SQL Server, which cannot be had here: listens on 127.0.0.1, speaks TDS 7.4 as
' System.Data.SqlClient expects, and runs every statement on one SQLite database file.
' Usage: SqlServer PORT DATABASE-FILE [SCRIPT ...]  (scripts are run when the file is new)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program

    Public Database As SqliteConnection
    Public ReadOnly DatabaseLock As New Object

    Sub Main(args As String())
        Dim Port As Integer = CInt(args(0))
        Dim IsNew As Boolean = Not File.Exists(args(1))
        Database = New SqliteConnection("Data Source=" & args(1))
        Database.Open()
        If IsNew Then
            For Each Script As String In args.Skip(2)
                For Each Batch As String In SqlRewriter.ScriptBatches(File.ReadAllText(Script))
                    Using Cmd As New SqliteCommand(Batch, Database)
                        Cmd.ExecuteNonQuery()
                    End Using
                Next
            Next
        End If
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & Port)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Dim Session As New TdsSession(Client)
            Dim Worker As New Thread(AddressOf Session.Run) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Sub

End Module
