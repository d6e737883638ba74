' Stands in for SQL Server: one client connection speaking TDS 7.4 (PRELOGIN, LOGIN7, SQL batches,
' RPC sp_executesql), its statements run on the shared SQLite database behind one lock.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Data.Sqlite

Public Class TdsSession

    Private Const PacketSize As Integer = 4096
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate As New DateTime(1900, 1, 1)
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream

    Private Enum ColType
        Int4
        Int8
        Bit
        Float
        DateTime
        NVarChar
    End Enum

    Private Class ResultSet
        Public Names As String()
        Public Types As ColType()
        Public Rows As New List(Of Object())
    End Class

    Public Sub New(Client As TcpClient)
        Me.Client = Client
        Stream = Client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim Type As Byte
                Dim Payload As Byte() = ReadMessage(Type)
                If Payload Is Nothing Then Exit Do
                Select Case Type
                    Case &H12 : Send(PreloginResponse())
                    Case &H10 : Send(LoginResponse())
                    Case &H1 : Send(Execute(SqlBatchText(Payload), Nothing, False))
                    Case &H3 : Send(Rpc(Payload))
                    Case &H6 : Send(Done(&H20, 0, &HFD))
                    ' Requests SQL Server accepts, such as the transaction manager messages
                    ' SqlClient sends for BeginTransaction, get only this error here.
                    Case Else : Send(ErrorTokens("Unsupported TDS message " & Type, False))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            Client.Close()
        End Try
    End Sub

    ' ---- packets ----

    Private Function ReadMessage(ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header(7) As Byte
            If Not ReadFully(Header) Then Return Nothing
            Type = Header(0)
            Dim Length As Integer = Header(2) * 256 + Header(3)
            Dim Body(Length - 9) As Byte
            If Not ReadFully(Body) Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And 1) = 1 Then Return Message.ToArray()
        Loop
    End Function

    Private Function ReadFully(Buffer As Byte()) As Boolean
        Dim Offset As Integer = 0
        While Offset < Buffer.Length
            Dim Count As Integer = Stream.Read(Buffer, Offset, Buffer.Length - Offset)
            If Count = 0 Then Return False
            Offset += Count
        End While
        Return True
    End Function

    Private Sub Send(Data As Byte())
        Dim Offset As Integer = 0
        Dim PacketId As Byte = 1
        Do
            Dim Count As Integer = Math.Min(PacketSize - 8, Data.Length - Offset)
            Dim Last As Boolean = Offset + Count >= Data.Length
            Dim Packet(Count + 7) As Byte
            Packet(0) = &H4
            Packet(1) = If(Last, CByte(1), CByte(0))
            Packet(2) = CByte((Count + 8) >> 8)
            Packet(3) = CByte((Count + 8) And &HFF)
            Packet(6) = PacketId
            Array.Copy(Data, Offset, Packet, 8, Count)
            Stream.Write(Packet, 0, Packet.Length)
            Offset += Count
            PacketId = CByte((PacketId + 1) Mod 256)
            If Last Then Exit Do
        Loop
    End Sub

    ' ---- login ----

    Private Function PreloginResponse() As Byte()
        ' Options VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, then their data.
        Dim Options As Byte()() = {New Byte() {10, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        ' Because ENCRYPTION is answered NOT_SUP, a client whose connection string requires
        ' encryption fails to connect, where SQL Server would set up TLS.
        Dim W As New BinaryWriter(New MemoryStream)
        Dim Offset As Integer = Options.Length * 5 + 1
        For i As Integer = 0 To Options.Length - 1
            W.Write(CByte(i))
            WriteBigEndian16(W, Offset)
            WriteBigEndian16(W, Options(i).Length)
            Offset += Options(i).Length
        Next
        W.Write(CByte(&HFF))
        For Each Data As Byte() In Options
            W.Write(Data)
        Next
        Return CType(W.BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' The LOGIN7 payload is never read. Any user name and password are accepted, and the session
    ''' always reports database master and a 4096-byte packet size, unlike SQL Server, which checks
    ''' the login and switches to the requested database.
    ''' </summary>
    Private Function LoginResponse() As Byte()
        Dim W As New BinaryWriter(New MemoryStream)
        WriteEnvChange(W, 1, BVarChar("DNNAuction"), BVarChar("master"))
        WriteEnvChange(W, 7, Concat(New Byte() {5}, Collation), New Byte() {0})
        WriteEnvChange(W, 4, BVarChar(PacketSize.ToString()), BVarChar(PacketSize.ToString()))
        Dim Ack As New BinaryWriter(New MemoryStream)
        Ack.Write(CByte(1))
        Ack.Write(New Byte() {&H74, 0, 0, 4})
        Ack.Write(BVarChar("Microsoft SQL Server"))
        Ack.Write(New Byte() {10, 0, 0, 0})
        Dim AckData As Byte() = CType(Ack.BaseStream, MemoryStream).ToArray()
        W.Write(CByte(&HAD))
        W.Write(CUShort(AckData.Length))
        W.Write(AckData)
        W.Write(Done(0, 0, &HFD))
        Return CType(W.BaseStream, MemoryStream).ToArray()
    End Function

    Private Sub WriteEnvChange(W As BinaryWriter, Type As Byte, NewValue As Byte(), OldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(1 + NewValue.Length + OldValue.Length))
        W.Write(Type)
        W.Write(NewValue)
        W.Write(OldValue)
    End Sub

    ' ---- requests ----

    Private Shared Function SkipAllHeaders(Payload As Byte()) As Integer
        Return BitConverter.ToInt32(Payload, 0)
    End Function

    Private Function SqlBatchText(Payload As Byte()) As String
        Dim Start As Integer = SkipAllHeaders(Payload)
        Return Encoding.Unicode.GetString(Payload, Start, Payload.Length - Start)
    End Function

    ''' <summary>sp_executesql: statement, parameter declarations, then the named values.</summary>
    Private Function Rpc(Payload As Byte()) As Byte()
        Dim R As New BinaryReader(New MemoryStream(Payload))
        R.BaseStream.Position = SkipAllHeaders(Payload)
        Dim NameLength As Integer = R.ReadUInt16()
        Dim IsExecuteSql As Boolean
        If NameLength = &HFFFF Then
            IsExecuteSql = R.ReadUInt16() = 10
        Else
            IsExecuteSql = String.Equals(Encoding.Unicode.GetString(R.ReadBytes(NameLength * 2)), "sp_executesql", StringComparison.OrdinalIgnoreCase)
        End If
        R.ReadUInt16()
        ' Stored procedures called by name, as SqlClient does for CommandType.StoredProcedure, are
        ' refused here though SQL Server runs them.
        If Not IsExecuteSql Then Return ErrorTokens("Only sp_executesql is supported", True)
        Dim Values As New List(Of KeyValuePair(Of String, Object))
        While R.BaseStream.Position < R.BaseStream.Length
            Dim Name As String = Encoding.Unicode.GetString(R.ReadBytes(R.ReadByte() * 2))
            R.ReadByte()
            Values.Add(New KeyValuePair(Of String, Object)(Name, ReadParameterValue(R)))
        End While
        ' Values(1), the parameter declarations, is skipped, so declared types, sizes and OUTPUT
        ' markers have no effect and no output parameter value is ever sent back, unlike SQL
        ' Server.
        Return Execute(CStr(Values(0).Value), Values.Skip(2).ToList(), True)
    End Function

    Private Function ReadParameterValue(R As BinaryReader) As Object
        Dim Type As Byte = R.ReadByte()
        Select Case Type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN, BITN, FLTN, MONEYN, DATETIMN, GUID
                R.ReadByte()
                Dim Length As Integer = R.ReadByte()
                If Length = 0 Then Return DBNull.Value
                Dim Data As Byte() = R.ReadBytes(Length)
                Select Case Type
                    Case &H26 : Return If(Length = 8, BitConverter.ToInt64(Data, 0), CLng(If(Length = 4, BitConverter.ToInt32(Data, 0), If(Length = 2, BitConverter.ToInt16(Data, 0), Data(0)))))
                    Case &H68 : Return Data(0) <> 0
                    Case &H6D : Return If(Length = 8, BitConverter.ToDouble(Data, 0), BitConverter.ToSingle(Data, 0))
                    Case &H6E : Return If(Length = 8, (CLng(BitConverter.ToInt32(Data, 0)) << 32 Or BitConverter.ToUInt32(Data, 4)) / 10000.0, BitConverter.ToInt32(Data, 0) / 10000.0)
                    Case &H6F
                        If Length = 4 Then Return BaseDate.AddDays(BitConverter.ToUInt16(Data, 0)).AddMinutes(BitConverter.ToUInt16(Data, 2))
                        Return BaseDate.AddDays(BitConverter.ToInt32(Data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(Data, 4) * 10 / 3.0))
                    Case Else : Return New Guid(Data).ToString()
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                R.ReadByte() : R.ReadByte()
                Dim Scale As Integer = R.ReadByte()
                Dim Length As Integer = R.ReadByte()
                If Length = 0 Then Return DBNull.Value
                Dim Positive As Boolean = R.ReadByte() = 1
                Dim Magnitude As New Numerics.BigInteger(Concat(R.ReadBytes(Length - 1), New Byte() {0}))
                ' Decimal, numeric and money values pass as Double, so digits beyond its precision
                ' are lost, where SQL Server keeps the exact value.
                Dim Value As Double = CDbl(Magnitude) / Math.Pow(10, Scale)
                Return If(Positive, Value, -Value)
            Case &HE7, &HA7, &HAF, &HEF, &HA5, &HAD ' NVARCHAR, VARCHAR, CHAR, NCHAR, VARBINARY, BINARY
                Dim MaxLength As Integer = R.ReadUInt16()
                Dim IsText As Boolean = Type <> &HA5 And Type <> &HAD
                If IsText Then R.ReadBytes(5)
                Dim Data As Byte()
                If MaxLength = &HFFFF Then
                    Data = ReadPlp(R)
                Else
                    Dim Length As Integer = R.ReadUInt16()
                    Data = If(Length = &HFFFF, Nothing, R.ReadBytes(Length))
                End If
                If Data Is Nothing Then Return DBNull.Value
                If Not IsText Then Return Data
                Return If(Type = &HE7 Or Type = &HEF, Encoding.Unicode.GetString(Data), Encoding.Latin1.GetString(Data))
            Case Else
                ' Parameter types not listed, such as those SqlClient uses for date, time and
                ' datetime2 values, are refused here though SQL Server takes them.
                Throw New NotSupportedException("Parameter type " & Type)
        End Select
    End Function

    Private Shared Function ReadPlp(R As BinaryReader) As Byte()
        If R.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim Data As New MemoryStream
        Do
            Dim Chunk As Integer = CInt(R.ReadUInt32())
            If Chunk = 0 Then Return Data.ToArray()
            Data.Write(R.ReadBytes(Chunk), 0, Chunk)
        Loop
    End Function

    ' ---- execution ----

    Private Function Execute(Sql As String, Parameters As List(Of KeyValuePair(Of String, Object)), IsRpc As Boolean) As Byte()
        Dim Results As New List(Of ResultSet)
        Dim RecordsAffected As Integer
        Try
            SyncLock Program.DatabaseLock
                Using Cmd As New SqliteCommand(SqlRewriter.Rewrite(Sql), Program.Database)
                    If Parameters IsNot Nothing Then
                        For Each P As KeyValuePair(Of String, Object) In Parameters
                            Cmd.Parameters.AddWithValue(P.Key, ToSqlite(P.Value))
                        Next
                    End If
                    Using Reader As SqliteDataReader = Cmd.ExecuteReader()
                        Do
                            If Reader.FieldCount > 0 Then Results.Add(ReadResult(Reader))
                        Loop While Reader.NextResult()
                        RecordsAffected = Reader.RecordsAffected
                    End Using
                End Using
            End SyncLock
        Catch ex As SqliteException
            Return ErrorTokens(ex.Message, IsRpc)
        End Try
        Dim W As New BinaryWriter(New MemoryStream)
        Dim DoneToken As Byte = If(IsRpc, CByte(&HFF), CByte(&HFD))
        For i As Integer = 0 To Results.Count - 1
            WriteResult(W, Results(i))
            Dim More As Boolean = IsRpc OrElse i < Results.Count - 1 OrElse RecordsAffected >= 0
            W.Write(Done(&H10 Or If(More, 1, 0), Results(i).Rows.Count, DoneToken, &HC1))
        Next
        If RecordsAffected >= 0 OrElse (Results.Count = 0 And Not IsRpc) Then
            W.Write(Done(&H10 Or If(IsRpc, 1, 0), Math.Max(RecordsAffected, 0), DoneToken, &HC5))
        End If
        If IsRpc Then
            W.Write(CByte(&H79))
            W.Write(0)
            W.Write(Done(0, 0, &HFE))
        End If
        Return CType(W.BaseStream, MemoryStream).ToArray()
    End Function

    Private Shared Function ToSqlite(Value As Object) As Object
        If TypeOf Value Is DateTime Then Return CDate(Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        If TypeOf Value Is Boolean Then Return If(CBool(Value), 1, 0)
        Return Value
    End Function

    Private Shared Function ReadResult(Reader As SqliteDataReader) As ResultSet
        Dim Result As New ResultSet
        Dim Count As Integer = Reader.FieldCount
        Result.Names = Enumerable.Range(0, Count).Select(Function(i) Reader.GetName(i)).ToArray()
        Dim Declared(Count - 1) As String
        For i As Integer = 0 To Count - 1
            Try
                Declared(i) = Reader.GetDataTypeName(i)
            Catch ex As InvalidOperationException
                Declared(i) = ""
            End Try
        Next
        While Reader.Read()
            Dim Row(Count - 1) As Object
            Reader.GetValues(Row)
            Result.Rows.Add(Row)
        End While
        Result.Types = Enumerable.Range(0, Count).Select(Function(i) ColumnType(Declared(i), Result.Rows.Select(Function(r) r(i)))).ToArray()
        Return Result
    End Function

    ''' <summary>From the declared type; with none, from the first non-null value.</summary>
    Private Shared Function ColumnType(Declared As String, Values As IEnumerable(Of Object)) As ColType
        Dim T As String = If(Declared, "").ToUpperInvariant()
        If T = "BIGINT" Then Return ColType.Int8
        If T.Contains("INT") Then Return ColType.Int4
        If T = "BIT" Then Return ColType.Bit
        ' Money, decimal and numeric columns go out as 8-byte floats, so SqlClient reads them as
        ' Double, not as the Decimal it would get from SQL Server.
        If {"MONEY", "FLOAT", "REAL", "DECIMAL", "NUMERIC", "DOUBLE"}.Any(Function(n) T.StartsWith(n)) Then Return ColType.Float
        If T.StartsWith("DATE") Then Return ColType.DateTime
        If T <> "" AndAlso T <> "BLOB" Then Return ColType.NVarChar
        Dim First As Object = Values.FirstOrDefault(Function(v) Not TypeOf v Is DBNull)
        If TypeOf First Is Long Then Return If(Values.All(Function(v) TypeOf v Is DBNull OrElse (CLng(v) >= Integer.MinValue And CLng(v) <= Integer.MaxValue)), ColType.Int4, ColType.Int8)
        If TypeOf First Is Double Then Return ColType.Float
        Return ColType.NVarChar
    End Function

    ' ---- tokens ----

    Private Sub WriteResult(W As BinaryWriter, Result As ResultSet)
        W.Write(CByte(&H81))
        W.Write(CUShort(Result.Names.Length))
        For i As Integer = 0 To Result.Names.Length - 1
            W.Write(0)
            W.Write(CUShort(1))
            Select Case Result.Types(i)
                Case ColType.Int4 : W.Write(New Byte() {&H26, 4})
                Case ColType.Int8 : W.Write(New Byte() {&H26, 8})
                Case ColType.Bit : W.Write(New Byte() {&H68, 1})
                Case ColType.Float : W.Write(New Byte() {&H6D, 8})
                Case ColType.DateTime : W.Write(New Byte() {&H6F, 8})
                Case Else
                    W.Write(CByte(&HE7))
                    ' Every text column is described as nvarchar(max) whatever length it was
                    ' declared with, so the size metadata SqlClient reports differs from SQL
                    ' Server's.
                    W.Write(CUShort(&HFFFF))
                    W.Write(Collation)
            End Select
            W.Write(BVarChar(Result.Names(i)))
        Next
        For Each Row As Object() In Result.Rows
            W.Write(CByte(&HD1))
            For i As Integer = 0 To Row.Length - 1
                WriteValue(W, Result.Types(i), Row(i))
            Next
        Next
    End Sub

    Private Shared Sub WriteValue(W As BinaryWriter, Type As ColType, Value As Object)
        If Type = ColType.NVarChar Then
            If TypeOf Value Is DBNull Then
                W.Write(&HFFFFFFFFFFFFFFFFUL)
                Return
            End If
            Dim Data As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(Value, CultureInfo.InvariantCulture))
            W.Write(CULng(Data.Length))
            If Data.Length > 0 Then
                W.Write(Data.Length)
                W.Write(Data)
            End If
            W.Write(0)
            Return
        End If
        Dim Bytes As Byte() = Nothing
        If Not TypeOf Value Is DBNull Then
            Try
                Select Case Type
                    Case ColType.Int4 : Bytes = BitConverter.GetBytes(Convert.ToInt32(Value, CultureInfo.InvariantCulture))
                    Case ColType.Int8 : Bytes = BitConverter.GetBytes(Convert.ToInt64(Value, CultureInfo.InvariantCulture))
                    Case ColType.Float : Bytes = BitConverter.GetBytes(Convert.ToDouble(Value, CultureInfo.InvariantCulture))
                    Case ColType.Bit
                        Dim Flag As Boolean
                        If Not (TypeOf Value Is String AndAlso Boolean.TryParse(CStr(Value), Flag)) Then Flag = Convert.ToDouble(Value, CultureInfo.InvariantCulture) <> 0
                        Bytes = New Byte() {If(Flag, CByte(1), CByte(0))}
                    Case ColType.DateTime
                        Dim D As DateTime = DateTime.Parse(Convert.ToString(Value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                        Bytes = Concat(BitConverter.GetBytes((D.Date - BaseDate).Days), BitConverter.GetBytes(CUInt(Math.Round(D.TimeOfDay.TotalMilliseconds * 3 / 10))))
                End Select
            Catch ex As FormatException
            Catch ex As InvalidCastException
            Catch ex As OverflowException
            End Try
        End If
        If Bytes Is Nothing Then
            W.Write(CByte(0))
        Else
            W.Write(CByte(Bytes.Length))
            W.Write(Bytes)
        End If
    End Sub

    ''' <summary>DONE, DONEPROC or DONEINPROC; SqlClient counts rows changed only when CurCmd is not SELECT (&HC1).</summary>
    Private Shared Function Done(Status As Integer, Count As Long, Token As Byte, Optional CurCmd As Integer = 0) As Byte()
        Dim W As New BinaryWriter(New MemoryStream)
        W.Write(Token)
        W.Write(CUShort(Status))
        W.Write(CUShort(CurCmd))
        W.Write(Count)
        Return CType(W.BaseStream, MemoryStream).ToArray()
    End Function

    Private Function ErrorTokens(Message As String, IsRpc As Boolean) As Byte()
        Dim Body As New BinaryWriter(New MemoryStream)
        ' Every error carries number 50000, state 1 and severity 16 with SQLite's message text,
        ' not the number and text SQL Server would give for the same fault.
        Body.Write(50000)
        Body.Write(CByte(1))
        Body.Write(CByte(16))
        Body.Write(CUShort(Message.Length))
        Body.Write(Encoding.Unicode.GetBytes(Message))
        Body.Write(BVarChar("SqlServerStandIn"))
        Body.Write(BVarChar(""))
        Body.Write(1)
        Dim Data As Byte() = CType(Body.BaseStream, MemoryStream).ToArray()
        Dim W As New BinaryWriter(New MemoryStream)
        W.Write(CByte(&HAA))
        W.Write(CUShort(Data.Length))
        W.Write(Data)
        W.Write(Done(2, 0, If(IsRpc, CByte(&HFE), CByte(&HFD))))
        Return CType(W.BaseStream, MemoryStream).ToArray()
    End Function

    Private Shared Function BVarChar(Text As String) As Byte()
        Return Concat(New Byte() {CByte(Text.Length)}, Encoding.Unicode.GetBytes(Text))
    End Function

    Private Shared Function Concat(A As Byte(), B As Byte()) As Byte()
        Return A.Concat(B).ToArray()
    End Function

    Private Shared Sub WriteBigEndian16(W As BinaryWriter, Value As Integer)
        W.Write(CByte(Value >> 8))
        W.Write(CByte(Value And &HFF))
    End Sub

End Class
