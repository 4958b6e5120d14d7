' Stand-in for SQL Server, which cannot be had here. It speaks TDS as System.Data.SqlClient does
' (pre-login without encryption, any SQL login, SQL batches and sp_executesql calls) and hands the
' SQL, one request at a time, to one in-memory SQLite database, mapping what the project's T-SQL has
' and SQLite lacks.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class Server
    Implements IDisposable

    Private Const PacketSize As Integer = 4096
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    ''' <summary>
    ''' SQL Server runs T-SQL as it is. Here each request is first rewritten by these regular
    ''' expressions, and only these constructs are mapped. A schema becomes an attached in-memory
    ''' database, TOP n becomes LIMIT n, and an IDENTITY column becomes INTEGER. All other T-SQL
    ''' reaches SQLite unchanged.
    ''' </summary>
    Private Shared ReadOnly Mappings As (Pattern As String, Replacement As String)() = {
        ("^\s*CREATE\s+SCHEMA\s+\[?(\w+)\]?", "ATTACH DATABASE ':memory:' AS $1"),
        ("\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+([^;]*)", "SELECT $1$3 LIMIT $2"),
        ("\bSCOPE_IDENTITY\(\)", "last_insert_rowid()"),
        ("\bSYSDATETIME\(\)", "(strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime'))"),
        ("\w+\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER")}

    Private ReadOnly db As New SqliteConnection("Data Source=:memory:")
    Private listener As TcpListener

    Public Sub New()
        db.Open()
    End Sub

    ''' <summary>
    ''' Runs a T-SQL script, its batches split on lines holding only GO.
    ''' </summary>
    Public Sub RunScript(path As String)
        For Each batch As String In Regex.Split(File.ReadAllText(path), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim() <> "" Then
                Using cmd As New SqliteCommand(Translate(batch), db)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub

    Public Sub Start(port As Integer)
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Call New Threading.Thread(AddressOf Accept) With {.IsBackground = True}.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener?.Stop()
        db.Dispose()
    End Sub

    Private Shared Function Translate(sql As String) As String
        For Each mapping In Mappings
            sql = Regex.Replace(sql, mapping.Pattern, mapping.Replacement, RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Next
        Return sql
    End Function

    Private Sub Accept()
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Call New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message As Byte() = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 : WriteMessage(stream, PreLoginReply())
                        ' Any login is accepted without checking the user or password, unlike SQL
                        ' Server, which rejects a login it does not know.
                        Case &H10 : WriteMessage(stream, LoginReply())
                        Case &H1
                            Dim headers As Integer = BitConverter.ToInt32(message, 0)
                            WriteMessage(stream, Execute(Encoding.Unicode.GetString(message, headers, message.Length - headers), {}, False))
                        Case &H3 : WriteMessage(stream, ExecuteRpc(message))
                        Case Else : Exit Do
                    End Select
                Loop
            Catch ex As IOException
                ' The client went away.
            End Try
        End Using
    End Sub

#Region " Packets "

    Private Shared Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(data, 0, data.Length)
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ''' <summary>
    ''' Sends a reply as packets of the negotiated size, the last marked end of message.
    ''' </summary>
    Private Shared Sub WriteMessage(stream As Stream, reply As Byte())
        Dim offset As Integer = 0
        Dim id As Integer = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, reply.Length - offset)
            Dim last As Boolean = offset + size = reply.Length
            Dim header As Byte() = {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, id And 255, 0}
            stream.Write(header, 0, 8)
            stream.Write(reply, offset, size)
            offset += size
            id += 1
            If last Then Exit Do
        Loop
    End Sub

#End Region

#Region " Replies "

    Private Shared Function PreLoginReply() As Byte()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, then their values.
        Return {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                16, 0, 0, 0, 0, 0, 2, 0, 0}
    End Function

    Private Shared Function LoginReply() As Byte()
        Return Build(Sub(w)
                         Token(w, &HE3, Build(Sub(b)
                                                  b.Write(CByte(1))
                                                  BVarChar(b, "master")
                                                  BVarChar(b, "master")
                                              End Sub))
                         Token(w, &HE3, Build(Sub(b)
                                                  b.Write(CByte(7))
                                                  b.Write(CByte(Collation.Length))
                                                  b.Write(Collation)
                                                  b.Write(CByte(0))
                                              End Sub))
                         Token(w, &HE3, Build(Sub(b)
                                                  b.Write(CByte(4))
                                                  BVarChar(b, PacketSize.ToString())
                                                  BVarChar(b, PacketSize.ToString())
                                              End Sub))
                         Token(w, &HAD, Build(Sub(b)
                                                  b.Write(New Byte() {1, &H74, 0, 0, 4})
                                                  BVarChar(b, "SQL Server stand-in")
                                                  b.Write(New Byte() {16, 0, 0, 0})
                                              End Sub))
                         Done(w, &HFD, 0, 0, 0)
                     End Sub)
    End Function

    ''' <summary>
    ''' An sp_executesql call: the statement, the declarations, then the parameters by name.
    ''' </summary>
    Private Function ExecuteRpc(message As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(message))
        r.ReadBytes(r.ReadInt32() - 4)
        r.ReadBytes(6) ' 0xFFFF, the procedure's id, the option flags
        Dim values As New List(Of SqliteParameter)
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
            r.ReadByte() ' status
            values.Add(New SqliteParameter(name, ReadValue(r)))
        Loop
        ' The named procedure is skipped unread, so every RPC request runs as sp_executesql: the
        ' first parameter is the statement, the second (the declarations) is dropped, and the rest
        ' bind by name.
        Return Execute(values(0).Value, values.Skip(2), True)
    End Function

    Private Shared Function ReadValue(r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H68 ' INTN, BITN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HE7, &HA7, &HAF ' NVARCHAR, VARCHAR, CHAR
                Dim maxLength As UShort = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim bytes As New MemoryStream()
                If maxLength = UShort.MaxValue Then
                    If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                    Dim chunk As UInteger = r.ReadUInt32()
                    Do While chunk > 0
                        bytes.Write(r.ReadBytes(chunk))
                        chunk = r.ReadUInt32()
                    Loop
                Else
                    Dim length As UShort = r.ReadUInt16()
                    If length = UShort.MaxValue Then Return DBNull.Value
                    bytes.Write(r.ReadBytes(length))
                End If
                Return If(type = &HE7, Encoding.Unicode, Encoding.Latin1).GetString(bytes.ToArray())
            Case Else
                ' Only integer, bit and character parameters are read. Any other parameter type,
                ' such as a date or decimal, throws here, although SQL Server accepts it.
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported")
        End Select
    End Function

    ''' <summary>
    ''' Runs the SQL and answers with each result set and the rows affected, or with SQLite's error.
    ''' </summary>
    Private Function Execute(sql As String, parameters As IEnumerable(Of SqliteParameter), inProc As Boolean) As Byte()
        Dim doneToken As Byte = If(inProc, &HFF, &HFD)
        Return Build(Sub(w)
                         Dim status As UShort = 0
                         Dim affected As Integer = -1
                         ' All connections share one SQLite database and run one request at a time
                         ' under this lock. SQL Server instead runs each session concurrently with
                         ' its own transactions.
                         SyncLock db
                             Try
                                 Using cmd As New SqliteCommand(Translate(sql), db)
                                     cmd.Parameters.AddRange(parameters)
                                     Using reader As SqliteDataReader = cmd.ExecuteReader()
                                         Do
                                             If reader.FieldCount > 0 Then WriteResult(w, reader, doneToken)
                                         Loop While reader.NextResult()
                                         affected = reader.RecordsAffected
                                     End Using
                                 End Using
                             Catch ex As Exception
                                 ' Every failure is reported as error 50000, class 16, with
                                 ' SQLite's message, not with SQL Server's own error number and
                                 ' text.
                                 WriteError(w, ex.Message)
                                 status = 2
                             End Try
                         End SyncLock
                         If inProc Then
                             If affected >= 0 Then Done(w, &HFF, &H11, 0, affected)
                             w.Write(CByte(&H79))
                             w.Write(0I)
                             Done(w, &HFE, status, 0, 0)
                         Else
                             Done(w, &HFD, status Or If(affected >= 0, &H10, 0), 0, Math.Max(affected, 0))
                         End If
                     End Sub)
    End Function

    ''' <summary>
    ''' Whole numbers go back as bigint, reals as float, columns declared as dates as datetime, the
    ''' rest as nvarchar.
    ''' </summary>
    Private Shared Sub WriteResult(w As BinaryWriter, reader As SqliteDataReader, doneToken As Byte)
        Dim count As Integer = reader.FieldCount
        Dim declared(count - 1) As String
        Dim rows As New List(Of Object())
        Do While reader.Read()
            If rows.Count = 0 Then
                For i As Integer = 0 To count - 1
                    declared(i) = reader.GetDataTypeName(i)
                Next
            End If
            Dim row(count - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        Loop

        w.Write(CByte(&H81))
        w.Write(CUShort(count))
        Dim types(count - 1) As Byte
        For i As Integer = 0 To count - 1
            Dim column As Integer = i
            Dim sample As Object = rows.Select(Function(row) row(column)).FirstOrDefault(Function(v) Not Convert.IsDBNull(v))
            ' A column's type is chosen from a declared DATE/TIME type or from its first non-null
            ' value. So an int, smallint or bit column comes back as bigint, and a column holding
            ' only nulls comes back as nvarchar. SQL Server would send each column's own type.
            If declared(i) IsNot Nothing AndAlso Regex.IsMatch(declared(i), "DATE|TIME", RegexOptions.IgnoreCase) Then
                types(i) = &H6F
            ElseIf TypeOf sample Is Long Then
                types(i) = &H26
            ElseIf TypeOf sample Is Double Then
                types(i) = &H6D
            Else
                types(i) = &HE7
            End If
            w.Write(0I) ' user type
            w.Write(CUShort(1)) ' nullable
            w.Write(types(i))
            If types(i) = &HE7 Then
                w.Write(CUShort(8000))
                w.Write(Collation)
            Else
                w.Write(CByte(8))
            End If
            BVarChar(w, reader.GetName(i))
        Next

        For Each row As Object() In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To count - 1
                WriteValue(w, types(i), row(i))
            Next
        Next
        Done(w, doneToken, &H11, &HC1, rows.Count)
    End Sub

    Private Shared Sub WriteValue(w As BinaryWriter, type As Byte, value As Object)
        If Convert.IsDBNull(value) Then
            If type = &HE7 Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        Select Case type
            Case &H26
                w.Write(CByte(8))
                w.Write(Convert.ToInt64(value))
            Case &H6D
                w.Write(CByte(8))
                w.Write(Convert.ToDouble(value))
            Case &H6F
                Dim d As DateTime = DateTime.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                w.Write(CByte(8))
                w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim bytes As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                w.Write(CUShort(bytes.Length))
                w.Write(bytes)
        End Select
    End Sub

    Private Shared Sub WriteError(w As BinaryWriter, message As String)
        Token(w, &HAA, Build(Sub(b)
                                 b.Write(50000I)
                                 b.Write(CByte(1)) ' state
                                 b.Write(CByte(16)) ' class: the statement failed
                                 b.Write(CUShort(message.Length))
                                 b.Write(Encoding.Unicode.GetBytes(message))
                                 BVarChar(b, "SQL Server stand-in")
                                 BVarChar(b, "")
                                 b.Write(1I)
                             End Sub))
    End Sub

#End Region

#Region " Tokens "

    Private Shared Function Build(write As Action(Of BinaryWriter)) As Byte()
        Dim stream As New MemoryStream()
        write(New BinaryWriter(stream))
        Return stream.ToArray()
    End Function

    ''' <summary>
    ''' A token whose body follows its length.
    ''' </summary>
    Private Shared Sub Token(w As BinaryWriter, type As Byte, body As Byte())
        w.Write(type)
        w.Write(CUShort(body.Length))
        w.Write(body)
    End Sub

    Private Shared Sub BVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Shared Sub Done(w As BinaryWriter, type As Byte, status As UShort, command As UShort, count As Long)
        w.Write(type)
        w.Write(status)
        w.Write(command)
        w.Write(count)
    End Sub

#End Region

End Class
