' Stand-in for Microsoft SQL Server, which can't be had on this machine. It listens on loopback
' only and speaks as much of the TDS protocol as the program's SqlClient calls need: PRELOGIN with
' no encryption, LOGIN7, SQL batches, sp_executesql with named parameters, and transaction
' requests. Each database is one SQLite file in the data folder, and the SQL runs there.
' Usage: SqlServer.exe [port, 1433] [data folder, data] [user, sa] [password, sa]
Module Program
    Friend DataFolder As String
    Friend User As String
    Friend Password As String

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        DataFolder = If(args.Length > 1, args(1), "data")
        User = If(args.Length > 2, args(2), "sa")
        Password = If(args.Length > 3, args(3), "sa")
        Directory.CreateDirectory(DataFolder)
        If Not File.Exists(FileOf("master")) Then SqliteConnection.CreateFile(FileOf("master"))
        SqliteFunction.RegisterFunction(GetType(GetDateFunction))
        SqliteFunction.RegisterFunction(GetType(ThaiCollation))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(DataFolder))
        Do
            Dim worker As New Threading.Thread(AddressOf New Session(listener.AcceptTcpClient()).Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Function FileOf(ByVal database As String) As String
        Return Path.Combine(DataFolder, database.ToLowerInvariant() & ".db")
    End Function
End Module

''' <summary>T-SQL's GETDATE(): the local time, in the form SQLite keeps dates in.</summary>
<SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetDateFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' Unlike SQL Server's GETDATE, which returns a datetime value, this returns text, so
        ' SQLite stores and compares the date as this string.
        Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
    End Function
End Class

''' <summary>The collation Thai_CI_AS: Thai order, case ignored.</summary>
<SqliteFunction(Name:="Thai_CI_AS", FuncType:=FunctionType.Collation)>
Public Class ThaiCollation
    Inherits SqliteFunction

    Private Shared ReadOnly Thai As Globalization.CompareInfo = Globalization.CultureInfo.GetCultureInfo("th-TH").CompareInfo

    Public Overrides Function Compare(ByVal x As String, ByVal y As String) As Integer
        Return Thai.Compare(x, y, Globalization.CompareOptions.IgnoreCase)
    End Function
End Class

''' <summary>
''' One client connection: reads each request and answers it with TDS tokens. A statement opens
''' the database file for itself, or runs on the connection of the open transaction.
''' </summary>
Class Session
    Private Shared ReadOnly Collation() As Byte = {9, 4, &HD0, 0, &H34}
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly answer As New MemoryStream
    Private ReadOnly writer As New BinaryWriter(answer, Encoding.Unicode)
    Private databaseName As String
    Private tran As SqliteTransaction
    Private transactionCount As Long

    Sub New(ByVal client As TcpClient)
        Me.client = client
        stream = client.GetStream()
    End Sub

    Sub Run()
        Try
            Dim type As Byte
            Dim request() As Byte = ReadMessage(type)
            While request IsNot Nothing
                Try
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10 : Login(request)
                        Case &H1 : Batch(request)
                        Case &H3 : Rpc(request)
                        Case &HE : TransactionRequest(request)
                        Case Else : Fail(50000, 16, "Request type " & type & " is not served.")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    ' Any exception other than a dropped connection is reported as error 50000,
                    ' severity 16, with the exception's message. SQL Server would give its own
                    ' error number for the failure. Anything already written for the request is
                    ' discarded first.
                    answer.SetLength(0)
                    Fail(50000, 16, ex.Message)
                End Try
                Send()
                request = ReadMessage(type)
            End While
        Catch ex As IOException
        Finally
            If tran IsNot Nothing Then tran.Connection.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(ByVal buffer() As Byte) As Boolean
        Dim count As Integer = 0
        While count < buffer.Length
            Dim read As Integer = stream.Read(buffer, count, buffer.Length - count)
            If read = 0 Then Return False
            count += read
        End While
        Return True
    End Function

    ''' <summary>Sends the answer as tabular result packets of at most 4096 bytes.</summary>
    Private Sub Send()
        writer.Flush()
        Dim data() As Byte = answer.ToArray()
        answer.SetLength(0)
        Dim offset As Integer = 0
        Dim packet As Integer = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim header() As Byte = {4, If(offset + size = data.Length, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packet And 255, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packet += 1
        Loop Until offset = data.Length
    End Sub

    ''' <summary>VERSION 11.0 and ENCRYPTION 2 (not supported), so that no encryption is used.</summary>
    Private Sub PreLogin()
        ' ENCRYPTION 2 tells the client that the server cannot encrypt. SQL Server would also
        ' offer or require TLS.
        writer.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
    End Sub

    Private Sub Login(ByVal request() As Byte)
        Dim text = Function(at As Integer) Encoding.Unicode.GetString(request, BitConverter.ToUInt16(request, at), BitConverter.ToUInt16(request, at + 2) * 2)
        ' LOGIN7 sends each byte of the password with its halves swapped and XORed with A5.
        Dim secret(BitConverter.ToUInt16(request, 46) * 2 - 1) As Byte
        For i As Integer = 0 To secret.Length - 1
            Dim b As Integer = request(BitConverter.ToUInt16(request, 44) + i) Xor &HA5
            secret(i) = ((b << 4) Or (b >> 4)) And 255
        Next
        databaseName = text(68)
        If databaseName = "" Then databaseName = "master"
        ' Only the one user and password given on the command line are accepted. SQL Server checks
        ' against its own logins.
        If text(40) <> User OrElse Encoding.Unicode.GetString(secret) <> Password Then
            Fail(18456, 14, "Login failed for user '" & text(40) & "'.")
        ElseIf DatabaseThere() Then
            EnvChange(1, BVarChar(databaseName), BVarChar("master"))
            EnvChange(7, BVarByte(Collation), BVarByte({}))
            Dim name() As Byte = BVarChar("SqlServer")
            writer.Write(CByte(&HAD))
            writer.Write(CUShort(name.Length + 9))
            writer.Write(New Byte() {1, &H74, 0, 0, 4})
            writer.Write(name)
            writer.Write(New Byte() {11, 0, 0, 0})
            Done(0, 0)
        End If
    End Sub

    ''' <summary>Runs a SQL batch: the text after ALL_HEADERS.</summary>
    Private Sub Batch(ByVal request() As Byte)
        Dim start As Integer = BitConverter.ToInt32(request, 0)
        Execute(Encoding.Unicode.GetString(request, start, request.Length - start), New List(Of SqliteParameter))
    End Sub

    ''' <summary>Runs sp_executesql: the statement, its parameter list, then its values.</summary>
    Private Sub Rpc(ByVal request() As Byte)
        Dim r As New BinaryReader(New MemoryStream(request), Encoding.Unicode)
        r.ReadBytes(r.ReadInt32() - 4)
        ' Any stored procedure other than sp_executesql (procedure id 10) is refused with error
        ' 2812. SQL Server would run it.
        If r.ReadUInt16() <> &HFFFF OrElse r.ReadUInt16() <> 10 Then
            Fail(2812, 16, "Only sp_executesql is served.")
            Return
        End If
        r.ReadUInt16()
        Dim values As New List(Of SqliteParameter)
        While r.BaseStream.Position < request.Length
            Dim name As New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            values.Add(New SqliteParameter(name, ReadValue(r)))
        End While
        Execute(values(0).Value, values.Skip(2).ToList())
    End Sub

    ''' <summary>Reads an NVARCHAR (also in chunks, for MAX) or DATETIMN parameter value.</summary>
    Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        If type = &H6F Then
            r.ReadByte()
            If r.ReadByte() = 0 Then Return DBNull.Value
            Return New DateTime(1900, 1, 1).AddDays(r.ReadInt32()).AddMilliseconds(r.ReadUInt32() / 0.3)
        End If
        ' Only NVARCHAR and DATETIMN parameter values are read. Any other type that a client
        ' sends, such as int or bit, ends the request with this error, where SQL Server would
        ' accept it.
        If type <> &HE7 Then Throw New NotSupportedException("Parameter type " & type & " is not served.")
        Dim maxLength As UShort = r.ReadUInt16()
        r.ReadBytes(5)
        If maxLength <> &HFFFF Then
            Dim size As UShort = r.ReadUInt16()
            If size = &HFFFF Then Return DBNull.Value
            Return Encoding.Unicode.GetString(r.ReadBytes(size))
        End If
        If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
        Dim value As New MemoryStream
        Dim chunk As Integer = r.ReadInt32()
        While chunk > 0
            value.Write(r.ReadBytes(chunk), 0, chunk)
            chunk = r.ReadInt32()
        End While
        Return Encoding.Unicode.GetString(value.ToArray())
    End Function

    ''' <summary>Begin (5), commit (7) and rollback (8) of a SQLite transaction.</summary>
    Private Sub TransactionRequest(ByVal request() As Byte)
        Dim kind As UShort = BitConverter.ToUInt16(request, BitConverter.ToInt32(request, 0))
        If kind = 5 Then
            If Not DatabaseThere() Then Return
            tran = Connect(databaseName).BeginTransaction()
            transactionCount += 1
            EnvChange(8, BVarByte(BitConverter.GetBytes(transactionCount)), BVarByte({}))
        Else
            Dim connection As SqliteConnection = tran.Connection
            If kind = 7 Then tran.Commit() Else tran.Rollback()
            connection.Dispose()
            tran = Nothing
            EnvChange(If(kind = 7, 9, 10), BVarByte({}), BVarByte(BitConverter.GetBytes(transactionCount)))
        End If
        Done(0, 0)
    End Sub

    ''' <summary>
    ''' CREATE and DROP DATABASE make and delete the file; other SQL runs on SQLite once the T-SQL
    ''' words that SQLite lacks (CLUSTERED, ON [PRIMARY]) are taken out.
    ''' </summary>
    Private Sub Execute(ByVal sql As String, ByVal values As List(Of SqliteParameter))
        Dim database As Match = Regex.Match(sql, "^\s*(CREATE|DROP)\s+DATABASE\s+\[?(\w+)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
        If database.Success Then
            Dim name As String = database.Groups(2).Value
            Dim creating As Boolean = database.Groups(1).Value.ToUpperInvariant() = "CREATE"
            If creating = File.Exists(FileOf(name)) Then
                Fail(If(creating, 1801, 3701), 16, "Database '" & name & If(creating, "' already exists.", "' does not exist."))
                Return
            End If
            If creating Then SqliteConnection.CreateFile(FileOf(name)) Else File.Delete(FileOf(name))
            Done(0, 0)
            Return
        End If
        If Not DatabaseThere() Then Return
        ' T-SQL has no '?' placeholders, which SQLite would take, outside quotes.
        If Regex.IsMatch(sql, "\?(?=([^']*'[^']*')*[^']*$)") Then
            Fail(102, 15, "Incorrect syntax near '?'.")
            Return
        End If
        ' These words are simply removed. SQL Server honours them as index and filegroup options.
        sql = Regex.Replace(sql, "\bCLUSTERED\b|\bON\s+\[PRIMARY\]", "", RegexOptions.IgnoreCase)
        Dim connection As SqliteConnection = If(tran Is Nothing, Connect(databaseName), tran.Connection)
        Try
            Using command As New SqliteCommand(sql, connection, tran)
                command.Parameters.AddRange(values.ToArray())
                Using reader As SqliteDataReader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then SendRows(reader)
                    Loop While reader.NextResult()
                    Done(If(reader.RecordsAffected < 0, 0, &H10), Math.Max(reader.RecordsAffected, 0))
                End Using
            End Using
        Finally
            If tran Is Nothing Then connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Column metadata, rows and a done token with their count. Whole numbers go as INTN, other
    ''' numbers as FLTN, dates as DATETIMN and the rest as NVARCHAR.
    ''' </summary>
    Private Sub SendRows(ByVal reader As SqliteDataReader)
        Dim kinds(reader.FieldCount - 1) As Byte
        writer.Write(CByte(&H81))
        writer.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To kinds.Length - 1
            Select Case Type.GetTypeCode(reader.GetFieldType(i))
                ' Every whole-number column, Boolean included, goes out as an 8-byte INTN. A
                ' client therefore reads Int64 where SQL Server would give Int32 for int or
                ' Boolean for bit.
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : kinds(i) = &H26
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : kinds(i) = &H6D
                Case TypeCode.DateTime : kinds(i) = &H6F
                Case Else : kinds(i) = &HE7
            End Select
            writer.Write(0)
            writer.Write(CUShort(1))
            writer.Write(kinds(i))
            If kinds(i) = &HE7 Then
                writer.Write(CUShort(8000))
                writer.Write(Collation)
            Else
                writer.Write(CByte(8))
            End If
            writer.Write(BVarChar(reader.GetName(i)))
        Next
        Dim rows As Long = 0
        While reader.Read()
            writer.Write(CByte(&HD1))
            For i As Integer = 0 To kinds.Length - 1
                If reader.IsDBNull(i) Then
                    If kinds(i) = &HE7 Then writer.Write(UShort.MaxValue) Else writer.Write(CByte(0))
                    Continue For
                End If
                If kinds(i) <> &HE7 Then writer.Write(CByte(8))
                Select Case kinds(i)
                    Case &H26 : writer.Write(Convert.ToInt64(reader.GetValue(i)))
                    Case &H6D : writer.Write(Convert.ToDouble(reader.GetValue(i)))
                    Case &H6F
                        Dim value As DateTime = reader.GetDateTime(i)
                        writer.Write((value.Date - New DateTime(1900, 1, 1)).Days)
                        writer.Write(CUInt(value.TimeOfDay.TotalMilliseconds * 0.3))
                    Case Else
                        Dim text() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                        writer.Write(CUShort(text.Length))
                        writer.Write(text)
                End Select
            Next
            rows += 1
        End While
        Done(&H11, rows)
    End Sub

    Private Shared Function Connect(ByVal database As String) As SqliteConnection
        Dim connection As New SqliteConnection("Data Source=" & FileOf(database) & ";Version=3")
        connection.Open()
        Return connection
    End Function

    ''' <summary>False, after error 4060, once the session's database file is gone.</summary>
    Private Function DatabaseThere() As Boolean
        If File.Exists(FileOf(databaseName)) Then Return True
        Fail(4060, 11, "Cannot open database """ & databaseName & """ requested by the login. The login failed.")
        Return False
    End Function

    Private Sub Fail(ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Dim server() As Byte = BVarChar("SqlServer")
        writer.Write(CByte(&HAA))
        writer.Write(CUShort(message.Length * 2 + server.Length + 13))
        writer.Write(number)
        writer.Write(CByte(1))
        writer.Write(severity)
        writer.Write(CUShort(message.Length))
        writer.Write(Encoding.Unicode.GetBytes(message))
        writer.Write(server)
        writer.Write(CByte(0))
        writer.Write(1)
        Done(2, 0)
    End Sub

    Private Sub EnvChange(ByVal type As Byte, ByVal newValue() As Byte, ByVal oldValue() As Byte)
        writer.Write(CByte(&HE3))
        writer.Write(CUShort(newValue.Length + oldValue.Length + 1))
        writer.Write(type)
        writer.Write(newValue)
        writer.Write(oldValue)
    End Sub

    Private Sub Done(ByVal status As UShort, ByVal count As Long)
        writer.Write(CByte(&HFD))
        writer.Write(status)
        writer.Write(CUShort(0))
        writer.Write(count)
    End Sub

    Private Shared Function BVarChar(ByVal value As String) As Byte()
        Return {CByte(value.Length)}.Concat(Encoding.Unicode.GetBytes(value)).ToArray()
    End Function

    Private Shared Function BVarByte(ByVal value() As Byte) As Byte()
        Return {CByte(value.Length)}.Concat(value).ToArray()
    End Function
End Class
