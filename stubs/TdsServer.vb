' Stand-in for the shop's SQL Server. It speaks the part of TDS that System.Data.SqlClient uses
' (PRELOGIN without encryption, LOGIN7 for sa, SQL batches) and runs each batch on SQLite: one
' file per Initial Catalog in the data folder, created with the tables that the program writes.
Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class TdsServer
    Private Const PacketSize As Integer = 4096
    Private Const DoneMore As Integer = &H1
    Private Const DoneError As Integer = &H2
    Private Const DoneCount As Integer = &H10

    ' The tables that the program writes, each with an identity.
    Private Const Schema As String =
        "create table if not exists Products (ProductID integer primary key autoincrement, UserCode nvarchar(50), BarCode nvarchar(50), ProductName nvarchar(200), ProductName2 nvarchar(200), ProductName3 nvarchar(50), PricePurchase float, UnitPrice float, Tax float, MarketingNO nvarchar(50), QuantityPerUnit int, QuantityPerUnit2nd int, ReorderLevel float, CategoryID int, SupplierID int, UnitsInStock float);" &
        "create table if not exists Purchase (OrderID integer primary key autoincrement, SupplierID int, EmployeeID int, OrderDate nvarchar(30), Final nvarchar(10), Status nvarchar(20), SubTotal float, Remark nvarchar(300));" &
        "create table if not exists [Purchase Details] (ID integer primary key autoincrement, OrderID int, ProductID int, UserCode nvarchar(50), ProductName nvarchar(200), UnitPrice float, Discount float, Quantity float, QuantityPerUnit2nd int, QuantityPerUnit int, Bultos2nd int, Bultos int, Tax float, PriceSale float);" &
        "create table if not exists Orders (OrderID integer primary key autoincrement, CustomerID int, EmployeeID int, OrderDate nvarchar(30), Final nvarchar(10), Status nvarchar(20), FacturaID int, AlbaranID int, RequiredDate nvarchar(30), ShipName nvarchar(50), ShipAddress nvarchar(100), Remark nvarchar(300), SubTotal float, ValueAddTax float, Receivd float, PayMode nvarchar(20), Cash float, VISA float, PayOthers float, TaxInclude nvarchar(10), Profits float, TaxC float, PriceBase float, PriceIncTax float, AttachTax float, ShipPostalCode nvarchar(20), Discount float);" &
        "create table if not exists [Order Details] (ID integer primary key autoincrement, OrderID int, ProductID int, BarCode nvarchar(50), UserCode nvarchar(50), ProductName nvarchar(200), UnitPricePuchase float, UnitPrice float, Discount float, Quantity float, QuantityPerUnit2nd int, QuantityPerUnit int, Bultos2nd int, Bultos int, Tax float, TaxC float);"

    Private ReadOnly listener As TcpListener
    Private ReadOnly dataFolder As String
    Private ReadOnly password As String

    Public Sub New(ByVal dataFolder As String, ByVal port As Integer, ByVal password As String)
        listener = New TcpListener(IPAddress.Loopback, port)
        Me.dataFolder = dataFolder
        Me.password = password
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(dataFolder)
        listener.Start()
        Dim accept As New Thread(AddressOf AcceptLoop)
        accept.IsBackground = True
        accept.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim db As SQLiteConnection = Nothing
        Try
            Dim stream As NetworkStream = client.GetStream()
            Do
                Dim type As Byte
                Dim message As Byte() = ReadMessage(stream, type)
                If message Is Nothing Then Exit Do
                Select Case type
                    Case &H12 ' PRELOGIN
                        ' Because encryption is refused, a client whose connection string demands
                        ' Encrypt=True cannot connect here, while a SQL Server holding a
                        ' certificate would encrypt the session.
                        Send(stream, PreloginReply())
                    Case &H10 ' LOGIN7
                        db = Login(stream, message)
                        If db Is Nothing Then Exit Do
                    Case &H1 ' SQL batch, after its ALL_HEADERS
                        If db Is Nothing Then Exit Do
                        Dim headers As Integer = BitConverter.ToInt32(message, 0)
                        Send(stream, RunBatch(db, Encoding.Unicode.GetString(message, headers, message.Length - headers)))
                    Case &H6 ' attention
                        Dim tokens As New BinaryWriter(New MemoryStream())
                        ' The attention is acknowledged at once with a DONE that carries the
                        ' attention bit. A batch has already run to its end before the next
                        ' message is read, so nothing is cancelled, whereas SQL Server stops the
                        ' batch that is running.
                        WriteDone(tokens, &H20, 0)
                        Send(stream, tokens)
                    ' Any other message type ends the session here. That includes the RPC requests
                    ' that SqlClient sends for stored procedures and for commands with parameters,
                    ' which SQL Server runs.
                    Case Else
                        Exit Do
                End Select
            Loop
        Catch ex As Exception
            ' A broken session ends; the server goes on.
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the packets of one message up to the one marked end of message. Nothing when the
    ''' client has closed the connection.
    ''' </summary>
    Private Shared Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header, 8) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(stream, data, data.Length) Then Return Nothing
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Shared Function ReadFully(ByVal stream As Stream, ByVal buffer As Byte(), ByVal count As Integer) As Boolean
        Dim done As Integer = 0
        While done < count
            Dim read As Integer = stream.Read(buffer, done, count - done)
            If read = 0 Then Return False
            done += read
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends the tokens written so far as a tabular result, cut into packets.
    ''' </summary>
    Private Shared Sub Send(ByVal stream As Stream, ByVal tokens As BinaryWriter)
        Dim data As Byte() = CType(tokens.BaseStream, MemoryStream).ToArray()
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, CByte(packetId And &HFF), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' PRELOGIN reply: version 14.0, encryption not supported, instance accepted, no MARS.
    ''' </summary>
    Private Shared Function PreloginReply() As BinaryWriter
        Dim reply As New BinaryWriter(New MemoryStream())
        Dim options As Byte()() = {New Byte() {14, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            reply.Write(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        reply.Write(CByte(&HFF))
        For Each value As Byte() In options
            reply.Write(value)
        Next
        Return reply
    End Function

    ''' <summary>
    ''' Checks LOGIN7's user and password. On success it opens the Initial Catalog's file and
    ''' answers with ENVCHANGE and LOGINACK; otherwise with error 18456, and returns Nothing.
    ''' </summary>
    Private Function Login(ByVal stream As Stream, ByVal message As Byte()) As SQLiteConnection
        Dim reply As New BinaryWriter(New MemoryStream())
        Dim user As String = LoginText(message, 40)
        Dim secret As Byte() = Encoding.Unicode.GetBytes(LoginText(message, 44))
        For i As Integer = 0 To secret.Length - 1
            Dim b As Integer = secret(i) Xor &HA5
            secret(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        ' Only the login sa with the password given at start is accepted. SQL Server checks any of
        ' its logins, so other accounts that work there fail here with 18456.
        If user <> "sa" OrElse Encoding.Unicode.GetString(secret) <> password Then
            WriteError(reply, 18456, 14, "Login failed for user '" & user & "'.")
            WriteDone(reply, DoneError, 0)
            Send(stream, reply)
            Return Nothing
        End If
        Dim catalog As String = LoginText(message, 68)
        If catalog.Length = 0 Then catalog = "master"
        ' A catalog with no file gets a new one holding the schema's empty tables. SQL Server
        ' instead refuses the login when the Initial Catalog does not exist.
        Dim db As New SQLiteConnection("Data Source=" & Path.Combine(dataFolder, catalog & ".db3") & ";Version=3;")
        db.Open()
        Using create As New SQLiteCommand(Schema, db)
            create.ExecuteNonQuery()
        End Using
        WriteEnvChange(reply, 1, catalog, "master")
        ' The packet size is fixed at 4096 whatever LOGIN7 asks for. SQL Server grants the
        ' requested size when it is in range.
        WriteEnvChange(reply, 4, CStr(PacketSize), CStr(PacketSize))
        ' LOGINACK: SQL_TSQL, the client's own TDS version (high byte first), name, version 14.0.
        Dim name As Byte() = Encoding.Unicode.GetBytes("SQL stand-in")
        reply.Write(CByte(&HAD))
        reply.Write(CUShort(1 + 4 + 1 + name.Length + 4))
        reply.Write(CByte(1))
        reply.Write(New Byte() {message(7), message(6), message(5), message(4)})
        reply.Write(CByte(name.Length \ 2))
        reply.Write(name)
        reply.Write(New Byte() {14, 0, 0, 0})
        WriteDone(reply, 0, 0)
        Send(stream, reply)
        Return db
    End Function

    Private Shared Function LoginText(ByVal message As Byte(), ByVal field As Integer) As String
        Return Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, field), BitConverter.ToUInt16(message, field + 2) * 2)
    End Function

    ''' <summary>
    ''' Runs each statement of the batch in turn. A statement that fails sends its error and the
    ''' batch goes on. scope_identity() is the last identity inserted in this batch, or NULL.
    ''' </summary>
    Private Shared Function RunBatch(ByVal db As SQLiteConnection, ByVal batch As String) As BinaryWriter
        Dim reply As New BinaryWriter(New MemoryStream())
        Dim statements As List(Of List(Of String)) = Split(Tokens(batch))
        Dim identity As String = "NULL"
        For i As Integer = 0 To statements.Count - 1
            Dim more As Integer = If(i < statements.Count - 1, DoneMore, 0)
            Try
                ' Statements run on SQLite after only N'…' and scope_identity() are rewritten.
                ' T-SQL that SQLite does not know, such as TOP or GETDATE(), fails here where SQL
                ' Server would run it.
                Using command As New SQLiteCommand(ToSqlite(statements(i), identity), db)
                    Using reader As SQLiteDataReader = command.ExecuteReader()
                        If reader.FieldCount > 0 Then
                            WriteDone(reply, more Or DoneCount, WriteResult(reply, reader))
                        Else
                            WriteDone(reply, more Or DoneCount, Math.Max(reader.RecordsAffected, 0))
                        End If
                    End Using
                End Using
                If FirstWord(statements(i)) = "INSERT" Then
                    Using command As New SQLiteCommand("select last_insert_rowid()", db)
                        identity = CStr(command.ExecuteScalar())
                    End Using
                End If
            Catch ex As Exception
                ' Every failure is reported as number 50000 at severity 16 with SQLite's own
                ' message. Code that inspects SqlException.Number therefore sees values SQL Server
                ' would not give.
                WriteError(reply, 50000, 16, ex.Message)
                WriteDone(reply, more Or DoneError, 0)
            End Try
        Next
        If statements.Count = 0 Then WriteDone(reply, 0, 0)
        Return reply
    End Function

    ''' <summary>
    ''' Cuts T-SQL into names, quoted parts ('…', […], "…") and single characters.
    ''' </summary>
    Private Shared Function Tokens(ByVal text As String) As List(Of String)
        Dim list As New List(Of String)
        Dim i As Integer = 0
        While i < text.Length
            Dim c As Char = text(i)
            Dim j As Integer = i + 1
            If IsNamePart(c) Then
                While j < text.Length AndAlso IsNamePart(text(j))
                    j += 1
                End While
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim close As Char = If(c = "["c, "]"c, c)
                j = text.IndexOf(close, j)
                ' A doubled closing character stands for itself.
                While j >= 0 AndAlso j + 1 < text.Length AndAlso text(j + 1) = close
                    j = text.IndexOf(close, j + 2)
                End While
                j = If(j < 0, text.Length, j + 1)
            End If
            list.Add(text.Substring(i, j - i))
            i = j
        End While
        Return list
    End Function

    Private Shared Function IsNamePart(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse "_@#$".IndexOf(c) >= 0
    End Function

    ''' <summary>
    ''' Splits a batch into statements, at ';' or, as T-SQL allows, where a new SELECT, INSERT,
    ''' UPDATE or DELETE begins outside brackets (but not INSERT … SELECT or UNION SELECT).
    ''' </summary>
    Private Shared Function Split(ByVal tokens As List(Of String)) As List(Of List(Of String))
        Dim statements As New List(Of List(Of String))
        Dim current As New List(Of String)
        Dim depth As Integer = 0
        Dim previous As String = ""
        Dim values As Boolean = False
        For Each token As String In tokens
            Dim word As String = token.ToUpperInvariant()
            Dim first As String = FirstWord(current)
            If token = "(" Then depth += 1
            If token = ")" Then depth -= 1
            Dim starts As Boolean = depth = 0 AndAlso first.Length > 0 AndAlso
                (word = "SELECT" OrElse word = "INSERT" OrElse word = "UPDATE" OrElse word = "DELETE") AndAlso
                Not (previous = "UNION" OrElse previous = "ALL" OrElse previous = "EXCEPT" OrElse previous = "INTERSECT") AndAlso
                Not (word = "SELECT" AndAlso first = "INSERT" AndAlso Not values)
            If (token = ";" AndAlso depth = 0) OrElse starts Then
                If first.Length > 0 Then statements.Add(current)
                current = New List(Of String)
                values = False
            End If
            If token <> ";" OrElse depth > 0 Then current.Add(token)
            If word = "VALUES" Then values = True
            If token.Trim().Length > 0 Then previous = word
        Next
        If FirstWord(current).Length > 0 Then statements.Add(current)
        Return statements
    End Function

    Private Shared Function FirstWord(ByVal statement As List(Of String)) As String
        For Each token As String In statement
            If token.Trim().Length > 0 Then Return token.ToUpperInvariant()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes the statement for SQLite: N'…' loses its N, scope_identity() becomes its value.
    ''' Bracketed names stay, as SQLite reads them too.
    ''' </summary>
    Private Shared Function ToSqlite(ByVal statement As List(Of String), ByVal identity As String) As String
        Dim sql As New StringBuilder()
        Dim i As Integer = 0
        While i < statement.Count
            Dim word As String = statement(i).ToUpperInvariant()
            If word = "N" AndAlso i + 1 < statement.Count AndAlso statement(i + 1).StartsWith("'") Then
                i += 1
            ElseIf word = "SCOPE_IDENTITY" AndAlso i + 2 < statement.Count AndAlso statement(i + 1) = "(" AndAlso statement(i + 2) = ")" Then
                sql.Append(identity)
                i += 3
            Else
                sql.Append(statement(i))
                i += 1
            End If
        End While
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Writes COLMETADATA and a ROW for each row; returns the number of rows. Each column is
    ''' bigint, float or nvarchar, after the values it holds.
    ''' </summary>
    Private Shared Function WriteResult(ByVal reply As BinaryWriter, ByVal reader As SQLiteDataReader) As Integer
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            For c As Integer = 0 To reader.FieldCount - 1
                row(c) = reader.GetValue(c)
            Next
            rows.Add(row)
        End While
        Dim types(reader.FieldCount - 1) As Byte
        reply.Write(CByte(&H81))
        reply.Write(CUShort(reader.FieldCount))
        For c As Integer = 0 To reader.FieldCount - 1
            types(c) = &H26 ' INTN
            For Each row As Object() In rows
                ' Column types follow the values read, not the declared types. Int columns arrive
                ' as bigint, so SqlClient gives Int64 where SQL Server would send int and give
                ' Int32. DateTime and Guid values become nvarchar text, and a result with no rows
                ' makes every column nvarchar.
                If TypeOf row(c) Is String OrElse TypeOf row(c) Is Byte() OrElse TypeOf row(c) Is DateTime OrElse TypeOf row(c) Is Guid Then
                    types(c) = &HE7 ' NVARCHAR
                    Exit For
                ElseIf TypeOf row(c) Is Double OrElse TypeOf row(c) Is Single OrElse TypeOf row(c) Is Decimal Then
                    types(c) = &H6D ' FLTN
                End If
            Next
            If rows.Count = 0 Then types(c) = &HE7
            reply.Write(0) ' user type
            reply.Write(CUShort(1)) ' nullable
            reply.Write(types(c))
            If types(c) = &HE7 Then
                reply.Write(CUShort(8000))
                reply.Write(New Byte() {&H9, &H4, &HD0, 0, &H34}) ' collation
            Else
                reply.Write(CByte(8))
            End If
            Dim name As String = reader.GetName(c)
            If name.Length > 128 Then name = name.Substring(0, 128)
            reply.Write(CByte(name.Length))
            reply.Write(Encoding.Unicode.GetBytes(name))
        Next
        For Each row As Object() In rows
            reply.Write(CByte(&HD1))
            For c As Integer = 0 To row.Length - 1
                If row(c) Is DBNull.Value Then
                    If types(c) = &HE7 Then reply.Write(CUShort(&HFFFF)) Else reply.Write(CByte(0))
                ElseIf types(c) = &HE7 Then
                    Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(row(c), Globalization.CultureInfo.InvariantCulture))
                    reply.Write(CUShort(text.Length))
                    reply.Write(text)
                ElseIf types(c) = &H6D Then
                    reply.Write(CByte(8))
                    reply.Write(Convert.ToDouble(row(c)))
                Else
                    reply.Write(CByte(8))
                    reply.Write(Convert.ToInt64(row(c)))
                End If
            Next
        Next
        Return rows.Count
    End Function

    Private Shared Sub WriteDone(ByVal reply As BinaryWriter, ByVal status As Integer, ByVal count As Long)
        reply.Write(CByte(&HFD))
        reply.Write(CUShort(status))
        reply.Write(CUShort(0))
        reply.Write(count)
    End Sub

    Private Shared Sub WriteError(ByVal reply As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal text As String)
        Dim server As String = "stand-in"
        reply.Write(CByte(&HAA))
        reply.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        reply.Write(number)
        reply.Write(CByte(1))
        reply.Write(severity)
        reply.Write(CUShort(text.Length))
        reply.Write(Encoding.Unicode.GetBytes(text))
        reply.Write(CByte(server.Length))
        reply.Write(Encoding.Unicode.GetBytes(server))
        reply.Write(CByte(0))
        reply.Write(0)
    End Sub

    Private Shared Sub WriteEnvChange(ByVal reply As BinaryWriter, ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        reply.Write(CByte(&HE3))
        reply.Write(CUShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2))
        reply.Write(type)
        reply.Write(CByte(newValue.Length))
        reply.Write(Encoding.Unicode.GetBytes(newValue))
        reply.Write(CByte(oldValue.Length))
        reply.Write(Encoding.Unicode.GetBytes(oldValue))
    End Sub
End Class
