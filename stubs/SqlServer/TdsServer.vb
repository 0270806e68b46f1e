Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO

' Stand-in for SQL Server (see README). It speaks as much TDS 7.4 as a managed SqlClient needs to
' log in (pre-login without encryption, any login accepted) and to run
' "SELECT * FROM [schema].[table]", in full or in schema-only form (SET FMTONLY ON). A table is the
' file <table>.csv of the folder, read at each statement: its first line names the columns, and
' every value is sent as text. Anything else is answered with an error message.

''' <summary>
''' Listens on 127.0.0.1 and serves each client on a thread of its own.
''' </summary>
Public Class TdsServer
    Private Const PACKET_SIZE As Integer = 4096
    Private Const TYPE_BATCH As Byte = 1, TYPE_REPLY As Byte = 4, TYPE_ATTENTION As Byte = 6, TYPE_LOGIN As Byte = 16, TYPE_PRELOGIN As Byte = 18
    Private Const DONE_FINAL As UShort = 0, DONE_ERROR As UShort = 2, DONE_COUNT As UShort = &H10, DONE_ATTENTION As UShort = &H20

    Private Shared ReadOnly FmtOnly As New Regex("SET\s+FMTONLY\s+(?<on>ON|OFF)\s*;?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly Statement As New Regex(
        "^\s*SELECT\s+\*\s+FROM\s+(?:\[(?:[^\]]|\]\])*\]\s*\.\s*)*\[(?<table>(?:[^\]]|\]\])*)\]\s*;?\s*$",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Private ReadOnly _folder As String

    Public Sub New(folder As String)
        _folder = folder
    End Sub

    ''' <summary>
    ''' Starts listening and returns the port (a free one for port 0); the server runs on
    ''' background threads.
    ''' </summary>
    Public Function Start(port As Integer) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptor As New Threading.Thread(
            Sub()
                Do
                    Dim client As TcpClient = listener.AcceptTcpClient()
                    Dim session As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
                    session.Start()
                Loop
            End Sub) With {.IsBackground = True}
        acceptor.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim payload As Byte() = ReadMessage(stream, type)
                    Select Case type
                        Case TYPE_PRELOGIN : Send(stream, PreLoginReply())
                        Case TYPE_LOGIN : Send(stream, LoginReply())
                        Case TYPE_BATCH : Send(stream, BatchReply(BatchText(payload)))
                        Case TYPE_ATTENTION : Send(stream, Done(DONE_ATTENTION, 0))
                        Case Else : Send(stream, ErrorReply($"The stand-in does not serve TDS messages of type {type}."))
                    End Select
                Loop
            Catch ex As EndOfStreamException
                ' The client has closed the connection.
            Catch ex As IOException
            End Try
        End Using
    End Sub

#Region " packets "
    ''' <summary>
    ''' Reads the packets of one message up to the one marked as its last.
    ''' </summary>
    Private Shared Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            ReadExactly(stream, header, 8)
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3) - 8
            Dim body(length - 1) As Byte
            ReadExactly(stream, body, length)
            message.Write(body, 0, length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Shared Sub ReadExactly(stream As Stream, buffer As Byte(), count As Integer)
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Throw New EndOfStreamException()
            done += n
        End While
    End Sub

    ''' <summary>
    ''' Sends a reply message in packets of at most PACKET_SIZE bytes.
    ''' </summary>
    Private Shared Sub Send(stream As Stream, message As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim length As Integer = Math.Min(PACKET_SIZE - 8, message.Length - offset)
            Dim last As Boolean = offset + length = message.Length
            Dim packet(length + 7) As Byte
            packet(0) = TYPE_REPLY
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((length + 8) >> 8)
            packet(3) = CByte((length + 8) And &HFF)
            packet(6) = packetId
            Buffer.BlockCopy(message, offset, packet, 8, length)
            stream.Write(packet, 0, packet.Length)
            offset += length
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub
#End Region

#Region " replies "
    ''' <summary>
    ''' Version 15.0, encryption not supported, no instance name, no MARS.
    ''' </summary>
    Private Shared Function PreLoginReply() As Byte()
        Dim options As Byte()() = {New Byte() {15, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim w As New TdsWriter
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.Byte1(CByte(i))
            w.UInt16BigEndian(offset)
            w.UInt16BigEndian(options(i).Length)
            offset += options(i).Length
        Next
        w.Byte1(&HFF)
        For Each value As Byte() In options
            w.Bytes(value)
        Next
        Return w.ToArray()
    End Function

    ''' <summary>
    ''' Accepts any login: LOGINACK for TDS 7.4, the database "master", then DONE.
    ''' </summary>
    Private Shared Function LoginReply() As Byte()
        Dim ack As New TdsWriter
        ack.Byte1(1)
        ack.Bytes(New Byte() {&H74, 0, 0, 4})
        ack.BVarChar("SQL Server stand-in")
        ack.Bytes(New Byte() {15, 0, 0, 0})
        Dim env As New TdsWriter
        env.Byte1(1)
        env.BVarChar("master")
        env.BVarChar("master")
        Dim w As New TdsWriter
        w.Token(&HAD, ack)
        w.Token(&HE3, env)
        w.Bytes(Done(DONE_FINAL, 0))
        Return w.ToArray()
    End Function

    Private Shared Function BatchText(payload As Byte()) As String
        ' The batch starts with ALL_HEADERS, whose first four bytes give its whole length.
        Dim headersLength As Integer = BitConverter.ToInt32(payload, 0)
        Return Encoding.Unicode.GetString(payload, headersLength, payload.Length - headersLength)
    End Function

    Private Function BatchReply(sql As String) As Byte()
        ' The schema-only form wraps the statement in SET FMTONLY ON ... SET FMTONLY OFF.
        Dim schemaOnly As Boolean = FmtOnly.Matches(sql).Cast(Of Match).Any(Function(f) f.Groups("on").Value.ToUpper = "ON")
        Dim m As Match = Statement.Match(FmtOnly.Replace(sql, String.Empty))
        If Not m.Success Then Return ErrorReply($"The stand-in serves only SELECT * FROM [schema].[table]; not: {sql}")
        Dim table As String = m.Groups("table").Value.Replace("]]", "]")
        Dim file As String = Path.Combine(_folder, table & ".csv")
        If Not IO.File.Exists(file) Then Return ErrorReply($"Invalid object name '{table}'.")

        Dim rows As New List(Of String())
        Using parser As New TextFieldParser(file, Encoding.UTF8) With {.TextFieldType = FieldType.Delimited}
            parser.SetDelimiters(",")
            While Not parser.EndOfData
                rows.Add(parser.ReadFields())
            End While
        End Using
        If rows.Count = 0 Then Return ErrorReply($"The file of table '{table}' has no header line.")

        Dim w As New TdsWriter
        w.Byte1(&H81)
        w.UInt16(rows(0).Length)
        For Each name As String In rows(0)
            ' User type 0, nullable, NVARCHAR(4000) with a Latin1 collation, then the name.
            w.Bytes(New Byte() {0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            w.BVarChar(name)
        Next
        Dim count As Integer = 0
        If Not schemaOnly Then
            For Each row As String() In rows.Skip(1)
                w.Byte1(&HD1)
                For i As Integer = 0 To rows(0).Length - 1
                    If i < row.Length Then w.USVarBytes(Left(row(i), 4000)) Else w.UInt16(&HFFFF)
                Next
                count += 1
            Next
        End If
        w.Bytes(Done(DONE_COUNT, count))
        Return w.ToArray()
    End Function

    Private Shared Function ErrorReply(message As String) As Byte()
        Dim err As New TdsWriter
        err.Int32(50000)
        err.Byte1(1)
        err.Byte1(16)
        err.UsVarChar(message)
        err.BVarChar("SQL Server stand-in")
        err.BVarChar(String.Empty)
        err.Int32(1)
        Dim w As New TdsWriter
        w.Token(&HAA, err)
        w.Bytes(Done(DONE_ERROR, 0))
        Return w.ToArray()
    End Function

    Private Shared Function Done(status As UShort, count As Integer) As Byte()
        Dim w As New TdsWriter
        w.Byte1(&HFD)
        w.UInt16(status)
        w.UInt16(&HC1)
        w.Bytes(BitConverter.GetBytes(CLng(count)))
        Return w.ToArray()
    End Function
#End Region

    ''' <summary>
    ''' Builds TDS data: little-endian numbers, UTF-16 text.
    ''' </summary>
    Private Class TdsWriter
        Private ReadOnly _data As New MemoryStream

        Public Sub Byte1(value As Integer)
            _data.WriteByte(CByte(value))
        End Sub

        Public Sub Bytes(value As Byte())
            _data.Write(value, 0, value.Length)
        End Sub

        Public Sub UInt16(value As Integer)
            Bytes(BitConverter.GetBytes(CUShort(value)))
        End Sub

        Public Sub UInt16BigEndian(value As Integer)
            Byte1(value >> 8)
            Byte1(value And &HFF)
        End Sub

        Public Sub Int32(value As Integer)
            Bytes(BitConverter.GetBytes(value))
        End Sub

        ''' <summary>
        ''' Text with its length in characters in one byte.
        ''' </summary>
        Public Sub BVarChar(text As String)
            Byte1(text.Length)
            Bytes(Encoding.Unicode.GetBytes(text))
        End Sub

        ''' <summary>
        ''' Text with its length in characters in two bytes.
        ''' </summary>
        Public Sub UsVarChar(text As String)
            UInt16(text.Length)
            Bytes(Encoding.Unicode.GetBytes(text))
        End Sub

        ''' <summary>
        ''' A value of an NVARCHAR column: its length in bytes in two bytes.
        ''' </summary>
        Public Sub USVarBytes(text As String)
            Dim value As Byte() = Encoding.Unicode.GetBytes(text)
            UInt16(value.Length)
            Bytes(value)
        End Sub

        ''' <summary>
        ''' A token with its data's length in two bytes.
        ''' </summary>
        Public Sub Token(type As Byte, data As TdsWriter)
            Byte1(type)
            UInt16(CInt(data._data.Length))
            data._data.WriteTo(_data)
        End Sub

        Public Function ToArray() As Byte()
            Return _data.ToArray()
        End Function
    End Class
End Class
