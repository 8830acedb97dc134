' SqlServerStandIn: a stand-in for SQL Server, which can't be had on this machine. It listens on
' 127.0.0.1, speaks just enough TDS for Mono's System.Data.SqlClient (shared/TDS.md), and relays
' each stored-procedure call to the MariaDB procedure of the same name, which does the real work.
' It holds no logic of the program's own.
'
' Usage: SqlServerStandIn PORT MARIADB-CONNECTION-STRING
' (or the environment variables STANDIN_PORT and STANDIN_MARIADB).

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MySqlConnector

Module StandIn

    ''' <summary>The MariaDB connection string, with the options the relay relies on.</summary>
    Public MariaDb As String

    Function Main(args As String()) As Integer
        Dim port = If(args.Length > 0, args(0), Environment.GetEnvironmentVariable("STANDIN_PORT"))
        Dim connect = If(args.Length > 1, args(1), Environment.GetEnvironmentVariable("STANDIN_MARIADB"))
        If String.IsNullOrEmpty(port) OrElse String.IsNullOrEmpty(connect) Then
            Console.Error.WriteLine("usage: SqlServerStandIn PORT MARIADB-CONNECTION-STRING")
            Return 2
        End If
        Dim builder As New MySqlConnectionStringBuilder(connect) With {
            .AllowUserVariables = True, .GuidFormat = MySqlGuidFormat.None, .TreatTinyAsBoolean = False}
        MariaDb = builder.ConnectionString

        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(port))
        listener.Start()
        Console.WriteLine("SqlServerStandIn listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
            worker.Start(client)
        Loop
    End Function

    ''' <summary>Serves one client connection until it closes.</summary>
    Private Sub Serve(state As Object)
        Dim client = DirectCast(state, TcpClient)
        Try
            Dim connection As New TdsConnection(client.GetStream())
            connection.Run()
        Catch ex As IOException
            ' The client went away.
        Catch ex As Exception
            Console.Error.WriteLine("connection dropped: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Sub WriteBVarChar(w As BinaryWriter, text As String)
        If text.Length > 255 Then text = text.Substring(0, 255)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub WriteUsVarChar(w As BinaryWriter, text As String)
        If text.Length > 65535 Then text = text.Substring(0, 65535)
        w.Write(CUShort(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Function ReadBVarChar(r As BinaryReader) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
    End Function

    ''' <summary>Writes a token whose body follows a two-byte length.</summary>
    Sub WriteToken(w As BinaryWriter, token As Byte, fill As Action(Of BinaryWriter))
        Dim body As New MemoryStream()
        fill(New BinaryWriter(body))
        w.Write(token)
        w.Write(CUShort(body.Length))
        w.Write(body.ToArray())
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Sub WriteDone(w As BinaryWriter, token As Byte, status As Integer, command As Integer, rows As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(rows)
    End Sub

    ''' <summary>An ERROR token, class 16: SqlClient throws SqlException with the message.</summary>
    Sub WriteError(w As BinaryWriter, number As Integer, message As String, procedure As String)
        WriteToken(w, &HAA, Sub(b)
                                b.Write(number)
                                b.Write(CByte(1))
                                b.Write(CByte(16))
                                WriteUsVarChar(b, message)
                                WriteBVarChar(b, "SqlServerStandIn")
                                WriteBVarChar(b, procedure)
                                b.Write(1)
                            End Sub)
    End Sub

End Module

''' <summary>One client connection: PRELOGIN, LOGIN7, then RPC requests, each in TDS packets.</summary>
Class TdsConnection

    Private ReadOnly Stream As NetworkStream
    Private PacketSize As Integer = 4096

    Sub New(stream As NetworkStream)
        Me.Stream = stream
    End Sub

    Sub Run()
        Do
            Dim type As Byte
            Dim message = ReadMessage(type)
            If message Is Nothing Then Return
            Select Case type
                Case &H12 ' PRELOGIN: encryption not supported
                    Send(New Byte() {1, 0, 6, 0, 1, &HFF, 2})
                Case &H10 ' LOGIN7
                    Send(Login(message))
                Case &H3 ' RPC
                    Send(Relay.Answer(message))
                Case &H6 ' attention: acknowledge it
                    Send(Reply(Sub(w) WriteDone(w, &HFD, &H20, 0, 0)))
                Case Else
                    Send(Reply(Sub(w)
                                   WriteError(w, 50000, "SqlServerStandIn relays stored-procedure calls only", "")
                                   WriteDone(w, &HFD, 2, 0, 0)
                               End Sub))
            End Select
        Loop
    End Sub

    ''' <summary>Reads the packets of one message; Nothing when the client has closed.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            Dim count = Stream.ReadAtLeast(header, 8, False)
            If count = 0 AndAlso message.Length = 0 Then Return Nothing
            If count < 8 Then Throw New EndOfStreamException()
            type = header(0)
            Dim payload((header(2) * 256 + header(3)) - 9) As Byte
            Stream.ReadExactly(payload)
            message.Write(payload)
            ' Status &H08 (reset connection) needs no answer; &H01 ends the message.
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    ''' <summary>Sends a reply in packets of at most the agreed packet size.</summary>
    Private Sub Send(payload As Byte())
        Dim room = PacketSize - 8
        Dim offset = 0
        Dim id = 1
        Do
            Dim size = Math.Min(room, payload.Length - offset)
            Dim last = offset + size = payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = CByte(id And &HFF)
            Array.Copy(payload, offset, packet, 8, size)
            Stream.Write(packet, 0, packet.Length)
            offset += size
            id += 1
            If last Then Return
        Loop
    End Sub

    Private Shared Function Reply(fill As Action(Of BinaryWriter)) As Byte()
        Dim buffer As New MemoryStream()
        fill(New BinaryWriter(buffer))
        Return buffer.ToArray()
    End Function

    ''' <summary>Takes the packet size from LOGIN7 and accepts any user: MariaDB's own account is
    ''' in the stand-in's connection string.</summary>
    Private Function Login(message As Byte()) As Byte()
        Dim asked = BitConverter.ToInt32(message, 8)
        If asked >= 512 AndAlso asked <= 32767 Then PacketSize = asked
        Return Reply(Sub(w)
                         ' ENVCHANGE 7, the SQL collation: SqlClient needs it for NVarChar.
                         WriteToken(w, &HE3, Sub(b) b.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0}))
                         WriteToken(w, &HAD, Sub(b)
                                                 b.Write(CByte(1))
                                                 b.Write(New Byte() {&H74, 0, 0, 4})
                                                 WriteBVarChar(b, "Microsoft SQL Server")
                                                 b.Write(New Byte() {11, 0, 0, 0})
                                             End Sub)
                         WriteDone(w, &HFD, 0, 0, 0)
                     End Sub)
    End Function

End Class
