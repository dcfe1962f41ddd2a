' Stand-in for Microsoft SQL Server, which can't be had here. A TDS listener on 127.0.0.1 that answers
' PRELOGIN (no encryption), LOGIN7 (any login) and SQL batches, with only what Mono's SqlClient needs.
' Each batch runs on a PostgreSQL database through ODBC; its rows come back with their column names,
' text as nvarchar and numbers, dates and booleans as such, or an error token with the database's message.
' Start: mono SqlServerStandIn.exe PORT "ODBC connection string"
Imports System.Data.Odbc
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading

Public Module SqlServerStandIn
    Private Const PacketSize As Integer = 4096

    Sub Main(ByVal args() As String)
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & Start(CInt(args(0)), args(1)))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    '在 Port (0: 任一空閒埠) 接受連線, 傳回所用的埠
    Public Function Start(ByVal Port As Integer, ByVal Odbc As String) As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim Acceptor As New Thread(
            Sub()
                Do
                    Dim Client = Listener.AcceptTcpClient()
                    Dim Worker As New Thread(Sub() Serve(Client, Odbc)) With {.IsBackground = True}
                    Worker.Start()
                Loop
            End Sub) With {.IsBackground = True}
        Acceptor.Start()
        Return CType(Listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Serve(ByVal Client As TcpClient, ByVal Odbc As String)
        Using Stream = Client.GetStream(), Database As New OdbcConnection(Odbc)
            Try
                Do
                    Dim Type As Byte
                    Dim Message = ReadMessage(Stream, Type)
                    If Message Is Nothing Then Exit Do
                    ' Only PRELOGIN, LOGIN7 and SQL batch messages get an answer. Any other
                    ' message, such as an RPC request or an attention, is read and dropped with no
                    ' reply, whereas SQL Server answers these, so a client waiting on one of them
                    ' blocks.
                    Select Case Type
                        Case &H12 : Send(Stream, PreloginAnswer())
                        Case &H10
                            ' The credentials in LOGIN7 are never read, and the database is always
                            ' opened with the ODBC string given at start. SQL Server checks the
                            ' login instead.
                            Database.Open()
                            Send(Stream, LoginAnswer())
                        Case &H1
                            Dim HeadersLength = BitConverter.ToInt32(Message, 0)
                            ' The batch text is passed to the ODBC database unchanged, so it must
                            ' be SQL that the database accepts; SQL Server would run it as T-SQL.
                            Send(Stream, RunBatch(Database, Encoding.Unicode.GetString(Message, HeadersLength, Message.Length - HeadersLength)))
                    End Select
                Loop
            Catch ex As IOException    '用戶端中斷連線
            End Try
        End Using
    End Sub

    '讀取一個訊息的所有封包; 連線結束時傳回 Nothing
    Private Function ReadMessage(ByVal Stream As Stream, ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header = ReadExactly(Stream, 8)
            If Header Is Nothing Then Return Nothing
            Type = Header(0)
            Dim Body = ReadExactly(Stream, (CInt(Header(2)) << 8 Or Header(3)) - 8)
            If Body Is Nothing Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And 1) = 1 Then Return Message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal Stream As Stream, ByVal Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done = 0
        Do While Done < Count
            Dim n = Stream.Read(Buffer, Done, Count - Done)
            If n = 0 Then Return Nothing
            Done += n
        Loop
        Return Buffer
    End Function

    '以回應封包 (類型 4) 送出, 最後一個封包標記訊息結束
    Private Sub Send(ByVal Stream As Stream, ByVal Message As Byte())
        Dim Offset = 0
        Dim Id As Byte = 1
        Do
            Dim Size = Math.Min(PacketSize - 8, Message.Length - Offset)
            Dim Last = Offset + Size = Message.Length
            Dim Header As Byte() = {4, If(Last, 1, 0), CByte((Size + 8) >> 8), CByte((Size + 8) And &HFF), 0, 0, Id, 0}
            Stream.Write(Header, 0, 8)
            Stream.Write(Message, Offset, Size)
            Offset += Size
            Id = CByte((Id + 1) And &HFF)
            If Last Then Exit Do
        Loop
    End Sub

    Private Function PreloginAnswer() As Byte()
        'VERSION, ENCRYPTION = 不支援, INSTOPT, THREADID, MARS = 關閉
        Dim Options As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim Answer As New MemoryStream
        Dim Offset = Options.Length * 5 + 1
        For i = 0 To Options.Length - 1
            Answer.Write({CByte(i), CByte(Offset >> 8), CByte(Offset And &HFF), 0, CByte(Options(i).Length)}, 0, 5)
            Offset += Options(i).Length
        Next
        Answer.WriteByte(&HFF)
        For Each o In Options
            Answer.Write(o, 0, o.Length)
        Next
        Return Answer.ToArray()
    End Function

    Private Function LoginAnswer() As Byte()
        Dim Answer As New Tokens
        Dim Ack As New Tokens
        Ack.Byte(1) : Ack.Bytes(&H74, 0, 0, 4) : Ack.BVarChar("SqlServerStandIn") : Ack.Bytes(15, 0, 0, 0)
        Answer.Byte(&HAD) : Answer.Short(Ack.Length) : Answer.Bytes(Ack.ToArray())
        Dim Env As New Tokens
        Env.Byte(4) : Env.BVarChar(CStr(PacketSize)) : Env.BVarChar(CStr(PacketSize))
        Answer.Byte(&HE3) : Answer.Short(Env.Length) : Answer.Bytes(Env.ToArray())
        Answer.Done(0, 0)
        Return Answer.ToArray()
    End Function

    Private Function RunBatch(ByVal Database As OdbcConnection, ByVal Sql As String) As Byte()
        Dim Answer As New Tokens
        Try
            Using Command As New OdbcCommand(Sql, Database), Reader = Command.ExecuteReader()
                If Reader.FieldCount = 0 Then
                    Answer.Done(&H10, Math.Max(Reader.RecordsAffected, 0))
                    Return Answer.ToArray()
                End If
                Dim Types(Reader.FieldCount - 1) As Type
                Dim Rows As New List(Of Object())
                For i = 0 To Types.Length - 1
                    Types(i) = Reader.GetFieldType(i)
                Next
                Do While Reader.Read()
                    Dim Row(Types.Length - 1) As Object
                    Reader.GetValues(Row)
                    Rows.Add(Row)
                Loop
                Dim Scales = Types.Select(Function(t, i) Rows.Select(Function(r) If(TypeOf r(i) Is Decimal, Decimal.GetBits(CDec(r(i)))(3) >> 16 And &HFF, 0)).DefaultIfEmpty(0).Max()).ToArray()
                Answer.Byte(&H81) : Answer.Short(Types.Length)
                For i = 0 To Types.Length - 1
                    Answer.Bytes(0, 0, 0, 0, 1, 0)
                    Answer.TypeInfo(Types(i), Scales(i))
                    Answer.BVarChar(Reader.GetName(i))
                Next
                For Each Row In Rows
                    Answer.Byte(&HD1)
                    For i = 0 To Types.Length - 1
                        Answer.Value(Types(i), Scales(i), Row(i))
                    Next
                Next
                Answer.Done(&H10, Rows.Count)
            End Using
        Catch ex As OdbcException
            Dim Text = If(ex.Errors.Count > 0, ex.Errors(0).Message, ex.Message)
            Dim Err As New Tokens
            ' Every failure is reported as number 50000, state 1, class 16, whatever the
            ' database's error was, while SQL Server sends each error's own number and severity.
            Err.Bytes(BitConverter.GetBytes(50000)) : Err.Byte(1) : Err.Byte(16)
            Err.Short(Text.Length) : Err.Bytes(Encoding.Unicode.GetBytes(Text))
            Err.BVarChar("SqlServerStandIn") : Err.BVarChar("") : Err.Bytes(BitConverter.GetBytes(1))
            Answer.Byte(&HAA) : Answer.Short(Err.Length) : Answer.Bytes(Err.ToArray())
            Answer.Done(2, 0)
        End Try
        Return Answer.ToArray()
    End Function

    'TDS 回應的位元組 (小端序)
    Private Class Tokens
        Private ReadOnly Buffer As New MemoryStream

        Public Sub [Byte](ByVal Value As Integer)
            Buffer.WriteByte(CByte(Value))
        End Sub
        Public Sub Bytes(ByVal ParamArray Values() As Byte)
            Buffer.Write(Values, 0, Values.Length)
        End Sub
        Public Sub [Short](ByVal Value As Integer)
            Bytes(BitConverter.GetBytes(CUShort(Value)))
        End Sub
        Public Sub BVarChar(ByVal Text As String)
            [Byte](Text.Length) : Bytes(Encoding.Unicode.GetBytes(Text))
        End Sub
        Public Sub Done(ByVal Status As Integer, ByVal Count As Long)
            [Byte](&HFD) : [Short](Status) : [Short](0) : Bytes(BitConverter.GetBytes(Count))
        End Sub
        Public ReadOnly Property Length As Integer
            Get
                Return CInt(Buffer.Length)
            End Get
        End Property
        Public Function ToArray() As Byte()
            Return Buffer.ToArray()
        End Function

        '欄位型別: INTN, FLTN, DECIMALN, BITN, DATETIMN, 其餘為 NVARCHAR(MAX)
        Public Sub TypeInfo(ByVal Type As Type, ByVal Scale As Integer)
            Select Case Type
                Case GetType(Short), GetType(Integer), GetType(Long) : Bytes(&H26, CByte(Size(Type)))
                Case GetType(Single), GetType(Double) : Bytes(&H6D, CByte(Size(Type)))
                ' Decimal columns are always described with precision 38, and the scale is the
                ' largest scale seen in that column's rows. SQL Server reports the column's
                ' declared precision and scale.
                Case GetType(Decimal) : Bytes(&H6A, 17, 38, CByte(Scale))
                Case GetType(Boolean) : Bytes(&H68, 1)
                Case GetType(DateTime) : Bytes(&H6F, 8)
                Case Else : Bytes(&HE7, &HFF, &HFF, 9, 4, &HD0, 0, &H34)
            End Select
        End Sub

        Public Sub Value(ByVal Type As Type, ByVal Scale As Integer, ByVal Item As Object)
            Dim IsNull = Item Is Nothing OrElse IsDBNull(Item)
            Dim IsText = Not {GetType(Short), GetType(Integer), GetType(Long), GetType(Single), GetType(Double), GetType(Boolean), GetType(Decimal), GetType(DateTime)}.Contains(Type)
            If IsNull AndAlso Not IsText Then [Byte](0) : Return
            Select Case Type
                Case GetType(Short) : [Byte](2) : Bytes(BitConverter.GetBytes(CShort(Item)))
                Case GetType(Integer) : [Byte](4) : Bytes(BitConverter.GetBytes(CInt(Item)))
                Case GetType(Long) : [Byte](8) : Bytes(BitConverter.GetBytes(CLng(Item)))
                Case GetType(Single) : [Byte](4) : Bytes(BitConverter.GetBytes(CSng(Item)))
                Case GetType(Double) : [Byte](8) : Bytes(BitConverter.GetBytes(CDbl(Item)))
                Case GetType(Boolean) : [Byte](1) : [Byte](If(CBool(Item), 1, 0))
                Case GetType(Decimal)
                    Dim Number = CDec(Item)
                    Dim Magnitude = BigInteger.Parse(Math.Abs(Number).ToString("F" & Scale, CultureInfo.InvariantCulture).Replace(".", "")).ToByteArray()
                    [Byte](17) : [Byte](If(Number < 0, 0, 1))
                    Bytes(Magnitude.Concat(New Byte(15) {}).Take(16).ToArray())
                Case GetType(DateTime)
                    Dim Moment = CDate(Item)
                    [Byte](8)
                    Bytes(BitConverter.GetBytes(CInt((Moment.Date - New DateTime(1900, 1, 1)).TotalDays)))
                    Bytes(BitConverter.GetBytes(CUInt(Math.Round(Moment.TimeOfDay.TotalMilliseconds * 0.3))))
                Case Else
                    If IsNull Then Bytes(BitConverter.GetBytes(ULong.MaxValue)) : Return
                    Dim Text = Encoding.Unicode.GetBytes(Convert.ToString(Item, CultureInfo.InvariantCulture))
                    Bytes(BitConverter.GetBytes(CULng(Text.Length)))
                    If Text.Length > 0 Then Bytes(BitConverter.GetBytes(Text.Length)) : Bytes(Text)
                    Bytes(0, 0, 0, 0)
            End Select
        End Sub

        Private Shared Function Size(ByVal Type As Type) As Integer
            Return Runtime.InteropServices.Marshal.SizeOf(Type)
        End Function
    End Class
End Module
