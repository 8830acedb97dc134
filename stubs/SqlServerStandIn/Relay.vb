' Relays one RPC request to MariaDB: "dbo.[Name]" becomes CALL Name(@o0, ...), where the leading
' OUT parameter @o0 carries the return value and the request's parameters follow in their order.

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports MySqlConnector

Module Relay

    Private Class Parameter
        Public Name As String
        Public Output As Boolean
        Public TypeInfo As Byte()
        Public Value As Object
    End Class

    Private ReadOnly Epoch As New DateTime(1900, 1, 1)
    ' NVarChar(4000) with the collation announced at login: the type of text columns.
    Private ReadOnly TextType As Byte() = {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}

    ''' <summary>Answers an RPC request: result rows, RETURNSTATUS, RETURNVALUEs, DONEPROC; or, on
    ''' any failure, ERROR and DONEPROC with the error bit.</summary>
    Function Answer(message As Byte()) As Byte()
        Dim procedure = ""
        Try
            Dim r As New BinaryReader(New MemoryStream(message))
            r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
            procedure = Encoding.Unicode.GetString(r.ReadBytes(r.ReadUInt16() * 2))
            r.ReadUInt16() ' option flags
            Dim parameters As New List(Of Parameter)
            While r.BaseStream.Position < message.Length
                parameters.Add(ReadParameter(r))
            End While
            Dim reply As New MemoryStream()
            CallProcedure(procedure, parameters, New BinaryWriter(reply))
            Return reply.ToArray()
        Catch ex As Exception
            Console.Error.WriteLine(procedure & ": " & ex.Message)
            Dim number = If(TypeOf ex Is MySqlException, DirectCast(ex, MySqlException).Number, 0)
            Dim reply As New MemoryStream()
            Dim w As New BinaryWriter(reply)
            WriteError(w, If(number > 0, number, 50000), ex.Message, procedure)
            WriteDone(w, &HFE, 2, &HE0, 0)
            Return reply.ToArray()
        End Try
    End Function

    Private Function ReadParameter(r As BinaryReader) As Parameter
        Dim p As New Parameter With {.Name = ReadBVarChar(r), .Output = (r.ReadByte() And 1) = 1}
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H24, &H6F ' INTN, GUID, DATETIMN
                p.TypeInfo = {type, r.ReadByte()}
                Dim data = r.ReadBytes(r.ReadByte())
                p.Value = If(data.Length = 0, DBNull.Value, FromTds(type, data))
            Case &HE7 ' NVARCHAR
                p.TypeInfo = {type}.Concat(r.ReadBytes(7)).ToArray()
                ' NVarChar(max) parameters are refused here with NotSupportedException, whereas
                ' SQL Server accepts them.
                If p.TypeInfo(1) = &HFF AndAlso p.TypeInfo(2) = &HFF Then
                    Throw New NotSupportedException(p.Name & ": NVarChar(max) is not supported")
                End If
                Dim count = r.ReadUInt16()
                p.Value = If(count = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(count))))
            ' Parameters of any TDS type other than INTN, GUID, DATETIMN and NVARCHAR, such as bit
            ' or decimal, are refused here, while SQL Server accepts them.
            Case Else
                Throw New NotSupportedException(p.Name & ": TDS type 0x" & type.ToString("X2") & " is not supported")
        End Select
        Return p
    End Function

    Private Function FromTds(type As Byte, data As Byte()) As Object
        Select Case type
            Case &H24
                Return New Guid(data).ToString()
            Case &H6F
                ' SmallDateTime values are refused here, though SQL Server takes them.
                If data.Length <> 8 Then Throw New NotSupportedException("SmallDateTime is not supported")
                Return Epoch.AddDays(BitConverter.ToInt32(data, 0)).AddTicks(BitConverter.ToUInt32(data, 4) * 100000L \ 3)
            Case Else
                Dim wide(7) As Byte
                Array.Copy(data, wide, data.Length)
                If (data(data.Length - 1) And &H80) <> 0 Then Array.Fill(wide, CByte(&HFF), data.Length, 8 - data.Length)
                Return BitConverter.ToInt64(wide, 0)
        End Select
    End Function

    Private Sub CallProcedure(procedure As String, parameters As List(Of Parameter), w As BinaryWriter)
        Dim name = procedure.Substring(procedure.LastIndexOf("."c) + 1).Trim("["c, "]"c)
        Using db As New MySqlConnection(MariaDb)
            db.Open()
            Dim run As New MySqlCommand() With {.Connection = db}
            Dim arguments As New List(Of String) From {"@o0"}
            Dim outputs As New List(Of String) From {"@o0"}
            For i = 0 To parameters.Count - 1
                If parameters(i).Output Then
                    arguments.Add("@o" & (i + 1))
                    outputs.Add("@o" & (i + 1))
                Else
                    arguments.Add("@p" & (i + 1))
                    run.Parameters.AddWithValue("@p" & (i + 1), parameters(i).Value)
                End If
            Next
            run.CommandText = "CALL `" & name.Replace("`", "``") & "`(" & String.Join(", ", arguments) & ")"
            Using reader = run.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then WriteRows(reader, w)
                Loop While reader.NextResult()
            End Using

            Dim fetch As New MySqlCommand("SELECT " & String.Join(", ", outputs), db)
            Using reader = fetch.ExecuteReader()
                reader.Read()
                w.Write(CByte(&H79)) ' RETURNSTATUS
                w.Write(If(reader.IsDBNull(0), 0, Convert.ToInt32(reader.GetValue(0))))
                Dim column = 1
                For i = 0 To parameters.Count - 1
                    Dim p = parameters(i)
                    If Not p.Output Then Continue For
                    w.Write(CByte(&HAC)) ' RETURNVALUE
                    w.Write(CUShort(i + 1))
                    WriteBVarChar(w, p.Name)
                    w.Write(CByte(1))
                    w.Write(0UI)
                    w.Write(CUShort(0))
                    w.Write(p.TypeInfo)
                    WriteValue(w, p.TypeInfo, reader.GetValue(column))
                    column += 1
                Next
            End Using
        End Using
        WriteDone(w, &HFE, 0, &HE0, 0)
    End Sub

    ''' <summary>One result set: COLMETADATA, a ROW per row, DONEINPROC. Integer columns go as
    ''' INTN, all others as NVarChar text.</summary>
    Private Sub WriteRows(reader As MySqlDataReader, w As BinaryWriter)
        Dim types(reader.FieldCount - 1)() As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            Select Case Type.GetTypeCode(reader.GetFieldType(i))
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                    types(i) = {&H26, 4}
                Case TypeCode.UInt32, TypeCode.Int64
                    types(i) = {&H26, 8}
                ' Each column that is not an integer, including dates, decimals and bits, is sent
                ' as NVarChar text here, where SQL Server sends every column in its own type.
                Case Else
                    types(i) = TextType
            End Select
            w.Write(0UI)
            w.Write(CUShort(1))
            w.Write(types(i))
            WriteBVarChar(w, reader.GetName(i))
        Next
        Dim rows = 0L
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                WriteValue(w, types(i), reader.GetValue(i))
            Next
            rows += 1
        End While
        WriteDone(w, &HFF, &H11, &HC1, rows)
    End Sub

    ''' <summary>Writes a value as the TYPE_INFO says: INTN, GUID, DATETIMN or NVARCHAR.</summary>
    Private Sub WriteValue(w As BinaryWriter, typeInfo As Byte(), value As Object)
        Dim isNull = value Is Nothing OrElse IsDBNull(value)
        Select Case typeInfo(0)
            Case &H26, &H24, &H6F
                If isNull Then
                    w.Write(CByte(0))
                ElseIf typeInfo(0) = &H26 Then
                    w.Write(typeInfo(1))
                    w.Write(BitConverter.GetBytes(Convert.ToInt64(value)), 0, typeInfo(1))
                ElseIf typeInfo(0) = &H24 Then
                    w.Write(CByte(16))
                    w.Write(Guid.Parse(Text(value)).ToByteArray())
                Else
                    Dim moment = Convert.ToDateTime(value, CultureInfo.InvariantCulture)
                    Dim days = (moment.Date - Epoch).Days
                    Dim ticks = CLng(Math.Round((moment - moment.Date).Ticks * 3 / 100000.0))
                    If ticks >= 25920000 Then days += 1 : ticks = 0
                    w.Write(CByte(8))
                    w.Write(days)
                    w.Write(CUInt(ticks))
                End If
            Case Else
                If isNull Then
                    w.Write(&HFFFFUS)
                Else
                    Dim s = Text(value)
                    Dim limit = BitConverter.ToUInt16(typeInfo, 1) \ 2
                    If s.Length > limit Then s = s.Substring(0, limit)
                    w.Write(CUShort(s.Length * 2))
                    w.Write(Encoding.Unicode.GetBytes(s))
                End If
        End Select
    End Sub

    Private Function Text(value As Object) As String
        If TypeOf value Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(value, Byte()))
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("s")
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

End Module
