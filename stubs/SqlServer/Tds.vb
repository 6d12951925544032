' Part of the SQL Server stand-in: the TDS 7.4 protocol as SqlClient speaks it (PRELOGIN without
' encryption, LOGIN7, SQL batches, RPC calls of sp_executesql, attention) and the token stream of
' the answers (COLMETADATA, ROW, DONE, ERROR, RETURNSTATUS, LOGINACK, ENVCHANGE).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>One value of a TDS column or parameter, with the SQL type it is declared as.</summary>
Public Class SqlValue
    ''' <summary>
    ''' Runs the server side of TDS for one connection. Messages are read and reassembled, run
    ''' through the interpreter, and each Reply is encoded as tokens and split into 4096-byte
    ''' packets. Several answers are fixed where SQL Server negotiates: no encryption, any login
    ''' accepted, a fixed database and packet size, attention acknowledged without cancelling, and
    ''' result columns typed from their values rather than declared types.
    ''' </summary>
    Public TypeName As String
    Public Value As Object

    Public Sub New(ByVal TypeName As String, ByVal Value As Object)
        Me.TypeName = TypeName
        Me.Value = Value
    End Sub
End Class

''' <summary>A result set to send: column names and rows of .NET values (DBNull for NULL).</summary>
Public Class ResultSet
    Public Names As New List(Of String)
    ''' <summary>PostgreSQL's type name of each column, for the type of a column of NULLs.</summary>
    Public Types As New List(Of String)
    Public Rows As New List(Of Object())
End Class

''' <summary>What a request answers, in order: result sets, row counts and errors.</summary>
Public Class Reply
    Public ReadOnly Items As New List(Of Object)

    Public Sub AddDone(ByVal Count As Long, ByVal IsSelect As Boolean, ByVal InProc As Boolean)
        Items.Add(New DoneItem With {.Count = Count, .IsSelect = IsSelect, .InProc = InProc})
    End Sub

    Public Class DoneItem
        Public Count As Long
        Public IsSelect As Boolean
        Public InProc As Boolean
    End Class
End Class

''' <summary>A T-SQL error to report: its number, message and severity.</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte

    Public Sub New(ByVal Number As Integer, ByVal Message As String, Optional ByVal Severity As Byte = 16)
        MyBase.New(Message)
        Me.Number = Number
        Me.Severity = Severity
    End Sub
End Class

Public Class TdsSession
    Private Const PacketSize As Integer = 4096
    Private ReadOnly Stream As NetworkStream
    Private ReadOnly Engine As Interpreter

    Public Sub New(ByVal Client As TcpClient, ByVal Engine As Interpreter)
        Stream = Client.GetStream()
        Me.Engine = Engine
    End Sub

    Public Sub Run()
        Try
            Do
                Dim Type As Byte
                Dim Payload As Byte() = ReadMessage(Type)
                If Payload Is Nothing Then Exit Do
                Select Case Type
                    Case &H12 : SendMessage(PreloginReply())
                    ' LOGIN7 is not parsed, so user, password and requested database are ignored,
                    ' unlike SQL Server, which authenticates the login and switches to that
                    ' database.
                    Case &H10 : SendMessage(LoginReply())
                    Case &H1 : SendMessage(Encode(RunBatch(Payload), False))
                    Case &H3 : SendMessage(Encode(RunRpc(Payload), True))
                    ' Each request runs to completion on this thread before the next message is
                    ' read, so this acknowledgement never cancels anything, unlike SQL Server.
                    Case &H6 : SendMessage(DoneToken(&HFD, &H20, 0, 0))
                    Case Else
                        Dim Failed As New Reply
                        Failed.Items.Add(New SqlError(40000, "The SQL Server stand-in does not support TDS message type " & Type))
                        SendMessage(Encode(Failed, False))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            Engine.Dispose()
            Stream.Dispose()
        End Try
    End Sub

    Private Function ReadExactly(ByVal Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done As Integer = 0
        While Done < Count
            Dim Read As Integer = Stream.Read(Buffer, Done, Count - Done)
            If Read <= 0 Then Return Nothing
            Done += Read
        End While
        Return Buffer
    End Function

    Private Function ReadMessage(ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header As Byte() = ReadExactly(8)
            If Header Is Nothing Then Return Nothing
            Type = Header(0)
            Dim Length As Integer = (CInt(Header(2)) << 8) Or Header(3)
            Dim Body As Byte() = ReadExactly(Length - 8)
            If Body Is Nothing Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And 1) = 1 Then Return Message.ToArray()
        Loop
    End Function

    Private Sub SendMessage(ByVal Payload As Byte())
        Dim Offset As Integer = 0
        Dim Id As Byte = 1
        Do
            Dim Size As Integer = Math.Min(PacketSize - 8, Payload.Length - Offset)
            Dim Last As Boolean = Offset + Size >= Payload.Length
            Dim Packet(Size + 7) As Byte
            Packet(0) = 4
            Packet(1) = If(Last, CByte(1), CByte(0))
            Packet(2) = CByte((Size + 8) >> 8)
            Packet(3) = CByte((Size + 8) And &HFF)
            Packet(6) = Id
            Array.Copy(Payload, Offset, Packet, 8, Size)
            Stream.Write(Packet, 0, Packet.Length)
            Offset += Size
            Id = CByte((Id + 1) And &HFF)
            If Last Then Exit Do
        Loop
    End Sub

    Private Shared Function PreloginReply() As Byte()
        ' Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, then their data.
        Dim Data As Byte()() = {New Byte() {16, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim Result As New MemoryStream
        Dim Offset As Integer = Data.Length * 5 + 1
        For i As Integer = 0 To Data.Length - 1
            Result.Write({CByte(i), CByte(Offset >> 8), CByte(Offset And &HFF), 0, CByte(Data(i).Length)}, 0, 5)
            Offset += Data(i).Length
        Next
        Result.WriteByte(&HFF)
        For Each D In Data
            Result.Write(D, 0, D.Length)
        Next
        Return Result.ToArray()
    End Function

    Private Shared Function LoginReply() As Byte()
        Dim W As New TokenWriter
        W.EnvChange(1, "iContact", "master")
        ' The packet size is always 4096, whatever LOGIN7 asks for; SQL Server normally grants the
        ' client's value.
        W.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        W.CollationChange()
        Dim Ack As New TokenWriter
        Ack.Byte1(1)
        Ack.Raw({&H74, 0, 0, 4})
        Ack.BVarChar("Microsoft SQL Server")
        Ack.Raw({16, 0, 7, 208})
        W.Byte1(&HAD)
        W.UInt16(Ack.Length)
        W.Raw(Ack.ToArray())
        W.Raw(DoneToken(&HFD, 0, 0, 0))
        Return W.ToArray()
    End Function

    Private Shared Function DoneToken(ByVal Token As Byte, ByVal Status As Integer, ByVal CurCmd As Integer, ByVal Count As Long) As Byte()
        Dim W As New TokenWriter
        W.Byte1(Token)
        W.UInt16(Status)
        W.UInt16(CurCmd)
        W.Raw(BitConverter.GetBytes(Count))
        Return W.ToArray()
    End Function

    Private Shared Function SkipAllHeaders(ByVal Payload As Byte()) As Integer
        Return BitConverter.ToInt32(Payload, 0)
    End Function

    Private Function RunBatch(ByVal Payload As Byte()) As Reply
        ' Only the total length of ALL_HEADERS is used, and the transaction descriptor inside it
        ' is ignored.
        Dim Start As Integer = SkipAllHeaders(Payload)
        Dim SQL As String = Encoding.Unicode.GetString(Payload, Start, Payload.Length - Start)
        Return Engine.RunBatch(SQL, New Dictionary(Of String, SqlValue)(StringComparer.OrdinalIgnoreCase))
    End Function

    Private Function RunRpc(ByVal Payload As Byte()) As Reply
        Dim R As New TdsReader(Payload, SkipAllHeaders(Payload))
        Dim NameLength As Integer = R.UInt16()
        Dim ProcName As String
        If NameLength = &HFFFF Then
            Dim ProcId As Integer = R.UInt16()
            ProcName = If(ProcId = 10, "sp_executesql", "#" & ProcId)
        Else
            ProcName = R.Chars(NameLength)
        End If
        R.UInt16()
        Dim Params As New List(Of KeyValuePair(Of String, SqlValue))
        ' Stops at a batch separator, so only the first of several RPC calls in one message runs,
        ' unlike SQL Server.
        While Not R.AtEnd
            Dim Name As String = R.Chars(R.Byte1())
            ' Parameter status flags are dropped, so output parameters never come back as
            ' RETURNVALUE tokens.
            R.Byte1()
            Params.Add(New KeyValuePair(Of String, SqlValue)(Name, R.TypedValue()))
        End While
        If ProcName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim Vars As New Dictionary(Of String, SqlValue)(StringComparer.OrdinalIgnoreCase)
            ' The second sp_executesql parameter, the declaration list, is skipped, so variable
            ' types come from each parameter's TYPE_INFO instead.
            For i As Integer = 2 To Params.Count - 1
                Vars(Params(i).Key) = Params(i).Value
            Next
            Return Engine.RunBatch(CStr(Params(0).Value.Value), Vars, True)
        End If
        Return Engine.RunProcedureRpc(ProcName, Params)
    End Function

    ''' <summary>The token stream of a reply; the last DONE says no more follows.</summary>
    Private Shared Function Encode(ByVal Reply As Reply, ByVal IsRpc As Boolean) As Byte()
        Dim W As New TokenWriter
        Dim Items As List(Of Object) = Reply.Items
        If Not IsRpc AndAlso (Items.Count = 0 OrElse Not TypeOf Items(Items.Count - 1) Is Reply.DoneItem) Then
            Items.Add(New Reply.DoneItem With {.Count = -1})
        End If
        Dim HadError As Boolean = False
        For i As Integer = 0 To Items.Count - 1
            Dim Item As Object = Items(i)
            Dim More As Boolean = IsRpc OrElse i < Items.Count - 1
            If TypeOf Item Is ResultSet Then
                W.WriteResultSet(CType(Item, ResultSet))
            ElseIf TypeOf Item Is SqlError Then
                W.WriteError(CType(Item, SqlError))
                HadError = True
            Else
                Dim D As Reply.DoneItem = CType(Item, Reply.DoneItem)
                Dim Status As Integer = If(More, 1, 0) Or If(D.Count >= 0, &H10, 0) Or If(HadError, 2, 0)
                HadError = False
                W.Raw(DoneToken(If(D.InProc OrElse IsRpc, &HFF, &HFD), Status, If(D.IsSelect, &HC1, &HC3), Math.Max(D.Count, 0)))
            End If
        Next
        If IsRpc Then
            ' RETURNSTATUS is always 0 here, whatever the procedure returns.
            W.Byte1(&H79)
            W.Raw(BitConverter.GetBytes(0))
            W.Raw(DoneToken(&HFE, If(HadError, 2, 0), 0, 0))
        ElseIf HadError Then
            W.Raw(DoneToken(&HFD, 2, 0, 0))
        End If
        Return W.ToArray()
    End Function

End Class

''' <summary>Reads the values of an RPC request.</summary>
Public Class TdsReader
    Private ReadOnly Data As Byte()
    Private Pos As Integer

    Public Sub New(ByVal Data As Byte(), ByVal Start As Integer)
        Me.Data = Data
        Pos = Start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length OrElse Data(Pos) = &HFF OrElse Data(Pos) = &H80
        End Get
    End Property

    Public Function Byte1() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function UInt16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function Bytes(ByVal Count As Integer) As Byte()
        Dim Result(Count - 1) As Byte
        Array.Copy(Data, Pos, Result, 0, Count)
        Pos += Count
        Return Result
    End Function

    Public Function Chars(ByVal Count As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(Count * 2))
    End Function

    Private Function Plp() As Byte()
        Dim Total As ULong = BitConverter.ToUInt64(Bytes(8), 0)
        If Total = ULong.MaxValue Then Return Nothing
        Dim Result As New MemoryStream
        Do
            Dim Chunk As Integer = BitConverter.ToInt32(Bytes(4), 0)
            If Chunk = 0 Then Exit Do
            Result.Write(Bytes(Chunk), 0, Chunk)
        Loop
        Return Result.ToArray()
    End Function

    ''' <summary>A TYPE_INFO followed by its value, as SqlClient sends parameters.</summary>
    Public Function TypedValue() As SqlValue
        Dim Type As Integer = Byte1()
        Select Case Type
            Case &H26 ' INTN
                Byte1()
                Dim Len As Integer = Byte1()
                Select Case Len
                    Case 0 : Return New SqlValue("int", DBNull.Value)
                    Case 1 : Return New SqlValue("int", CInt(Byte1()))
                    Case 2 : Return New SqlValue("int", CInt(BitConverter.ToInt16(Bytes(2), 0)))
                    Case 4 : Return New SqlValue("int", BitConverter.ToInt32(Bytes(4), 0))
                    Case Else : Return New SqlValue("bigint", BitConverter.ToInt64(Bytes(8), 0))
                End Select
            Case &H68 ' BITN
                Byte1()
                Return New SqlValue("bit", If(Byte1() = 0, DBNull.Value, CObj(Byte1() <> 0)))
            Case &H6D ' FLTN
                Byte1()
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("float", DBNull.Value)
                If Len = 4 Then Return New SqlValue("float", CDbl(BitConverter.ToSingle(Bytes(4), 0)))
                Return New SqlValue("float", BitConverter.ToDouble(Bytes(8), 0))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                Byte1()
                Byte1()
                Dim Scale As Integer = Byte1()
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("decimal", DBNull.Value)
                Dim Positive As Boolean = Byte1() = 1
                Dim Magnitude As Byte() = Bytes(Len - 1)
                Dim Value As Decimal = CDec(New System.Numerics.BigInteger(Magnitude.Concat({CByte(0)}).ToArray())) / CDec(Math.Pow(10, Scale))
                Return New SqlValue("decimal", If(Positive, Value, -Value))
            Case &H6E ' MONEYN
                Byte1()
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("money", DBNull.Value)
                If Len = 4 Then Return New SqlValue("money", CDec(BitConverter.ToInt32(Bytes(4), 0)) / 10000D)
                Dim High As Long = BitConverter.ToInt32(Bytes(4), 0)
                Dim Low As Long = BitConverter.ToUInt32(Bytes(4), 0)
                Return New SqlValue("money", CDec((High << 32) Or Low) / 10000D)
            Case &H6F ' DATETIMN
                Byte1()
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("datetime", DBNull.Value)
                If Len = 4 Then
                    Dim Days As Integer = BitConverter.ToUInt16(Bytes(2), 0)
                    Return New SqlValue("datetime", New Date(1900, 1, 1).AddDays(Days).AddMinutes(BitConverter.ToUInt16(Bytes(2), 0)))
                End If
                Dim D As Integer = BitConverter.ToInt32(Bytes(4), 0)
                Dim Ticks As UInteger = BitConverter.ToUInt32(Bytes(4), 0)
                Return New SqlValue("datetime", New Date(1900, 1, 1).AddDays(D).AddMilliseconds(Math.Round(Ticks * 10 / 3.0)))
            Case &H28 ' DATEN
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("date", DBNull.Value)
                Dim B As Byte() = Bytes(3)
                Return New SqlValue("date", New Date(1, 1, 1).AddDays(B(0) Or (CInt(B(1)) << 8) Or (CInt(B(2)) << 16)))
            Case &H2A ' DATETIME2N
                Dim Scale As Integer = Byte1()
                Dim Len As Integer = Byte1()
                If Len = 0 Then Return New SqlValue("datetime2", DBNull.Value)
                Dim B As Byte() = Bytes(Len)
                Dim TimeUnits As Long = 0
                For i As Integer = Len - 4 To 0 Step -1
                    TimeUnits = (TimeUnits << 8) Or B(i)
                Next
                Dim Days As Integer = B(Len - 3) Or (CInt(B(Len - 2)) << 8) Or (CInt(B(Len - 1)) << 16)
                Return New SqlValue("datetime2", New Date(1, 1, 1).AddDays(Days).AddTicks(TimeUnits * CLng(Math.Pow(10, 7 - Scale))))
            Case &H24 ' GUID
                Byte1()
                Dim Len As Integer = Byte1()
                Return New SqlValue("uniqueidentifier", If(Len = 0, DBNull.Value, CObj(New Guid(Bytes(16)).ToString())))
            ' Collation bytes are skipped, and single-byte strings are decoded as Latin-1 rather
            ' than with the code page SQL Server takes from the collation.
            Case &HE7, &HA7, &HEF, &HAF ' NVARCHAR, VARCHAR, NCHAR, CHAR
                Dim MaxLen As Integer = UInt16()
                Bytes(5)
                Dim Unicode As Boolean = Type = &HE7 OrElse Type = &HEF
                Dim Raw As Byte()
                If MaxLen = &HFFFF Then
                    Raw = Plp()
                Else
                    Dim Len As Integer = UInt16()
                    Raw = If(Len = &HFFFF, Nothing, Bytes(Len))
                End If
                If Raw Is Nothing Then Return New SqlValue("nvarchar", DBNull.Value)
                Return New SqlValue("nvarchar", If(Unicode, Encoding.Unicode.GetString(Raw), Encoding.Latin1.GetString(Raw)))
            Case &HA5, &HAD ' VARBINARY, BINARY
                Dim MaxLen As Integer = UInt16()
                Dim Raw As Byte()
                If MaxLen = &HFFFF Then
                    Raw = Plp()
                Else
                    Dim Len As Integer = UInt16()
                    Raw = If(Len = &HFFFF, Nothing, Bytes(Len))
                End If
                Return New SqlValue("varbinary", If(Raw Is Nothing, DBNull.Value, CObj(Raw)))
            Case &H7F : Return New SqlValue("bigint", BitConverter.ToInt64(Bytes(8), 0))
            Case &H38 : Return New SqlValue("int", BitConverter.ToInt32(Bytes(4), 0))
            Case &H34 : Return New SqlValue("int", CInt(BitConverter.ToInt16(Bytes(2), 0)))
            Case &H30 : Return New SqlValue("int", Byte1())
            Case &H32 : Return New SqlValue("bit", Byte1() <> 0)
            Case &H1F : Return New SqlValue("nvarchar", DBNull.Value)
        End Select
        ' Unlisted types, such as time, datetimeoffset or table-valued parameters, are rejected
        ' with error 40000.
        Throw New SqlError(40000, "The SQL Server stand-in does not support parameter type 0x" & Type.ToString("X2"))
    End Function
End Class

''' <summary>Writes the tokens of an answer.</summary>
Public Class TokenWriter
    Private ReadOnly Buffer As New MemoryStream
    Private Shared ReadOnly Collation As Byte() = {9, 4, 208, 0, 52}

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(Buffer.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function

    Public Sub Raw(ByVal Data As Byte())
        Buffer.Write(Data, 0, Data.Length)
    End Sub

    Public Sub Byte1(ByVal Value As Integer)
        Buffer.WriteByte(CByte(Value))
    End Sub

    Public Sub UInt16(ByVal Value As Integer)
        Raw(BitConverter.GetBytes(CUShort(Value)))
    End Sub

    Public Sub BVarChar(ByVal Text As String)
        Byte1(Text.Length)
        Raw(Encoding.Unicode.GetBytes(Text))
    End Sub

    Public Sub USVarChar(ByVal Text As String)
        UInt16(Text.Length)
        Raw(Encoding.Unicode.GetBytes(Text))
    End Sub

    Public Sub EnvChange(ByVal Type As Integer, ByVal NewValue As String, ByVal OldValue As String)
        Dim Body As New TokenWriter
        Body.Byte1(Type)
        Body.BVarChar(NewValue)
        Body.BVarChar(OldValue)
        Byte1(&HE3)
        UInt16(Body.Length)
        Raw(Body.ToArray())
    End Sub

    ''' <summary>ENVCHANGE of the default collation, which SqlClient uses for string parameters.</summary>
    Public Sub CollationChange()
        Byte1(&HE3)
        UInt16(8)
        Byte1(7)
        Byte1(5)
        Raw(Collation)
        Byte1(0)
    End Sub

    Public Sub WriteError(ByVal E As SqlError)
        Dim Body As New TokenWriter
        Body.Raw(BitConverter.GetBytes(E.Number))
        Body.Byte1(1)
        Body.Byte1(E.Severity)
        Body.USVarChar(If(E.Message.Length > 4000, E.Message.Substring(0, 4000), E.Message))
        ' The server name is fixed, the procedure name is empty, and state and line number are
        ' always 1.
        Body.BVarChar("SqlServerStandIn")
        Body.BVarChar("")
        Body.Raw(BitConverter.GetBytes(1))
        Byte1(&HAA)
        UInt16(Body.Length)
        Raw(Body.ToArray())
    End Sub

    Private Enum Kind
        Int4
        Int8
        Bit
        Float
        Dec
        DateTime
        Text
    End Enum

    ''' <summary>
    ''' Column types come from the values, not from declared types: a bigint column whose values fit
    ''' in int goes as int, and an all-NULL column falls back to its PostgreSQL type name.
    ''' </summary>
    Private Shared Function KindOf(ByVal Values As IEnumerable(Of Object), ByVal PgType As String) As Kind
        Dim Found As Object = Values.FirstOrDefault(Function(V) Not IsDBNull(V) AndAlso V IsNot Nothing)
        Select Case True
            Case Found Is Nothing
                Select Case PgType.Split("("c)(0)
                    Case "integer", "smallint", "bigint" : Return Kind.Int4
                    Case "boolean" : Return Kind.Bit
                    Case "numeric" : Return Kind.Dec
                    Case "double precision", "real" : Return Kind.Float
                    Case "timestamp without time zone", "timestamp with time zone", "date" : Return Kind.DateTime
                End Select
                Return Kind.Text
            Case TypeOf Found Is Integer, TypeOf Found Is Short, TypeOf Found Is Byte : Return Kind.Int4
            Case TypeOf Found Is Long
                Return If(Values.All(Function(V) IsDBNull(V) OrElse V Is Nothing OrElse (CLng(V) >= Integer.MinValue AndAlso CLng(V) <= Integer.MaxValue)), Kind.Int4, Kind.Int8)
            Case TypeOf Found Is Boolean : Return Kind.Bit
            Case TypeOf Found Is Double, TypeOf Found Is Single : Return Kind.Float
            Case TypeOf Found Is Decimal : Return Kind.Dec
            Case TypeOf Found Is Date, TypeOf Found Is DateOnly, TypeOf Found Is DateTimeOffset : Return Kind.DateTime
        End Select
        Return Kind.Text
    End Function

    Private Shared Function ScaleOf(ByVal D As Decimal) As Integer
        Return (Decimal.GetBits(D)(3) >> 16) And &HFF
    End Function

    Public Sub WriteResultSet(ByVal RS As ResultSet)
        Dim Kinds As New List(Of Kind)
        Dim Scales As New List(Of Integer)
        For c As Integer = 0 To RS.Names.Count - 1
            Dim Col As Integer = c
            Dim Column = RS.Rows.Select(Function(R) R(Col))
            Kinds.Add(KindOf(Column, If(c < RS.Types.Count, RS.Types(c), "")))
            Scales.Add(If(Kinds(c) = Kind.Dec, Column.Where(Function(V) TypeOf V Is Decimal).Select(Function(V) ScaleOf(CDec(V))).DefaultIfEmpty(0).Max(), 0))
        Next
        Byte1(&H81)
        UInt16(RS.Names.Count)
        For c As Integer = 0 To RS.Names.Count - 1
            Raw(BitConverter.GetBytes(0))
            ' Every column is flagged nullable, whatever its definition.
            UInt16(1)
            Select Case Kinds(c)
                Case Kind.Int4 : Raw({&H26, 4})
                Case Kind.Int8 : Raw({&H26, 8})
                Case Kind.Bit : Raw({&H68, 1})
                Case Kind.Float : Raw({&H6D, 8})
                ' Decimals always carry precision 38 and the largest scale found in the column.
                Case Kind.Dec : Raw({&H6A, 17, 38, CByte(Scales(c))})
                ' Every date or time value goes as 8-byte datetime, so date and datetime2 columns
                ' lose their type.
                Case Kind.DateTime : Raw({&H6F, 8})
                Case Else
                    ' Text of any kind goes as nvarchar(max), one PLP chunk per value.
                    Raw({&HE7, &HFF, &HFF})
                    Raw(Collation)
            End Select
            BVarChar(RS.Names(c))
        Next
        For Each Row In RS.Rows
            Byte1(&HD1)
            For c As Integer = 0 To RS.Names.Count - 1
                WriteValue(Kinds(c), Scales(c), Row(c))
            Next
        Next
    End Sub

    Private Sub WriteValue(ByVal K As Kind, ByVal Scale As Integer, ByVal V As Object)
        Dim IsNull As Boolean = V Is Nothing OrElse IsDBNull(V)
        Select Case K
            Case Kind.Int4
                If IsNull Then Byte1(0) Else Byte1(4) : Raw(BitConverter.GetBytes(Convert.ToInt32(V)))
            Case Kind.Int8
                If IsNull Then Byte1(0) Else Byte1(8) : Raw(BitConverter.GetBytes(Convert.ToInt64(V)))
            Case Kind.Bit
                If IsNull Then Byte1(0) Else Byte1(1) : Byte1(If(CBool(V), 1, 0))
            Case Kind.Float
                If IsNull Then Byte1(0) Else Byte1(8) : Raw(BitConverter.GetBytes(Convert.ToDouble(V)))
            Case Kind.Dec
                If IsNull Then
                    Byte1(0)
                Else
                    Dim D As Decimal = CDec(V)
                    Dim Unscaled As System.Numerics.BigInteger = New System.Numerics.BigInteger(Decimal.Round(Math.Abs(D) * CDec(Math.Pow(10, Scale))))
                    Dim Magnitude(15) As Byte
                    Dim B As Byte() = Unscaled.ToByteArray()
                    Array.Copy(B, Magnitude, Math.Min(B.Length, 16))
                    Byte1(17)
                    Byte1(If(D < 0, 0, 1))
                    Raw(Magnitude)
                End If
            Case Kind.DateTime
                If IsNull Then
                    Byte1(0)
                Else
                    Dim D As Date = If(TypeOf V Is DateOnly, CType(V, DateOnly).ToDateTime(TimeOnly.MinValue), If(TypeOf V Is DateTimeOffset, CType(V, DateTimeOffset).DateTime, CDate(V)))
                    Dim Days As Integer = (D.Date - New Date(1900, 1, 1)).Days
                    Dim Ticks As Long = CLng(Math.Round(D.TimeOfDay.TotalMilliseconds * 0.3))
                    If Ticks >= 25920000 Then Days += 1 : Ticks = 0
                    Byte1(8)
                    Raw(BitConverter.GetBytes(Days))
                    Raw(BitConverter.GetBytes(CUInt(Ticks)))
                End If
            Case Else
                If IsNull Then
                    Raw(BitConverter.GetBytes(ULong.MaxValue))
                Else
                    Dim Text As String = If(TypeOf V Is Date, CDate(V).ToString("yyyy-MM-dd HH:mm:ss.fff"), Convert.ToString(V, Globalization.CultureInfo.InvariantCulture))
                    Dim Data As Byte() = Encoding.Unicode.GetBytes(Text)
                    Raw(BitConverter.GetBytes(CULng(Data.Length)))
                    If Data.Length > 0 Then
                        Raw(BitConverter.GetBytes(Data.Length))
                        Raw(Data)
                    End If
                    Raw(BitConverter.GetBytes(0))
                End If
        End Select
    End Sub
End Class
