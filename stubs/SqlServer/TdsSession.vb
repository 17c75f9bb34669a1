' Part of the SQL Server stand-in (see Program.vb): one client connection. It answers PRELOGIN
' (encryption not supported) and LOGIN7, runs SQL batches, RPC sp_executesql and RPC to a stored
' procedure on PostgreSQL, and returns the real results: column metadata and rows, row counts,
' OUTPUT values, and PostgreSQL's errors as TDS errors.
Public Class TdsSession
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _postgres As String
    Private ReadOnly _out As New MemoryStream
    Private ReadOnly _w As BinaryWriter
    Private _db As NpgsqlConnection

    Public Sub New(client As TcpClient, postgres As String)
        _client = client
        _stream = client.GetStream()
        _postgres = postgres
        _w = New BinaryWriter(_out)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim message = ReadMessage(type)
                If message Is Nothing Then Exit Do
                Try
                    Select Case type
                        Case &H12 : Prelogin()
                        Case &H10 : Login()
                        Case &H1 : Batch(message)
                        Case &H3 : Rpc(message)
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    _out.SetLength(0)
                    WriteError(ex.Message)
                    Done(&HFD, 2, 0)
                End Try
                Send()
            Loop
        Catch ex As IOException
        Finally
            If _db IsNot Nothing Then _db.Dispose()
            _client.Close()
        End Try
    End Sub

    ' A message is one or more packets: an 8-byte header (type, status with bit 0 on the last one,
    ' big-endian length) and the data.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(data) Then Return Nothing
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim count = _stream.Read(buffer, read, buffer.Length - read)
            If count = 0 Then Return False
            read += count
        End While
        Return True
    End Function

    Private Sub Send()
        Dim data = _out.ToArray()
        _out.SetLength(0)
        Dim offset = 0, packet = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim header As Byte() = {4, If(offset + size = data.Length, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packet And 255, 0}
            _stream.Write(header, 0, 8)
            _stream.Write(data, offset, size)
            offset += size
            packet += 1
        Loop Until offset = data.Length
    End Sub

    Private Sub Prelogin()
        ' Options VERSION, ENCRYPTION, INSTOPT and MARS (token, big-endian offset and length), then
        ' their values: version 15.0.2000, encryption 2 (not supported), no instance, no MARS.
        _w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             15, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login()
        _db = New NpgsqlConnection(_postgres)
        _db.Open()
        ' SQL Server finds unqualified names in dbo; the es-ES page writes dates day/month/year.
        Using setup As New NpgsqlCommand("SET search_path = dbo, public; SET DateStyle = 'ISO, DMY'", _db)
            setup.ExecuteNonQuery()
        End Using
        Dim name = "SQL Server stand-in"
        ' LOGINACK: interface T-SQL, TDS 7.4 (big-endian), server name and version.
        _w.Write(CByte(&HAD))
        _w.Write(CUShort(10 + name.Length * 2))
        _w.Write(New Byte() {1, &H74, 0, 0, 4})
        WriteBVarChar(name)
        _w.Write(New Byte() {15, 0, 7, &HD0})
        ' ENVCHANGE: the database, then the collation.
        Dim database = "Conciliacion_QV"
        _w.Write(CByte(&HE3))
        _w.Write(CUShort(3 + database.Length * 2))
        _w.Write(CByte(1))
        WriteBVarChar(database)
        WriteBVarChar("")
        _w.Write(New Byte() {&HE3, 8, 0, 7, 5})
        _w.Write(Collation)
        _w.Write(CByte(0))
        Done(&HFD, 0, 0)
    End Sub

    ' Both requests start with ALL_HEADERS, whose first 4 bytes give its length.
    Private Shared Function SkipHeaders(message As Byte()) As BinaryReader
        Dim reader As New BinaryReader(New MemoryStream(message))
        reader.ReadBytes(reader.ReadInt32() - 4)
        Return reader
    End Function

    Private Sub Batch(message As Byte())
        Dim reader = SkipHeaders(message)
        Dim sql = Encoding.Unicode.GetString(reader.ReadBytes(message.Length))
        Execute(sql, New List(Of NpgsqlParameter), New List(Of String), &HFD)
        Done(&HFD, 0, 0)
    End Sub

    ' An RPC names its procedure, or gives the number of a system one (10, sp_executesql, is the
    ' only one SqlClient sends here), then its parameters. sp_executesql takes the statement, the
    ' parameters' declarations, then their values.
    Private Sub Rpc(message As Byte())
        Dim reader = SkipHeaders(message)
        Dim nameLength = reader.ReadUInt16()
        Dim procedure = "sp_executesql"
        If nameLength = &HFFFF Then
            reader.ReadUInt16()
        Else
            procedure = Encoding.Unicode.GetString(reader.ReadBytes(nameLength * 2))
        End If
        reader.ReadUInt16()
        Dim parameters As New List(Of NpgsqlParameter), outputs As New List(Of String)
        While reader.BaseStream.Position < message.Length
            Dim output As Boolean
            Dim parameter = ReadParameter(reader, output)
            parameters.Add(parameter)
            If output Then outputs.Add(parameter.ParameterName)
        End While
        If procedure = "sp_executesql" Then
            Execute(CStr(parameters(0).Value), parameters.Skip(2).ToList(), outputs, &HFF)
        Else
            Dim names = parameters.Select(Function(p) p.ParameterName)
            Execute("CALL " & procedure & "(" & String.Join(", ", names) & ")", parameters, outputs, &HFF)
        End If
        Done(&HFE, 0, 0)
    End Sub

    ' Name, status (bit 0: OUTPUT, bit 1: no value given), type and value of INTN and NVARCHAR
    ' parameters, the types that SqlClient sends for this project. PostgreSQL gets each value as
    ' text of unknown type and reads it as its context needs, as SQL Server converts an nvarchar.
    Private Shared Function ReadParameter(reader As BinaryReader, ByRef output As Boolean) As NpgsqlParameter
        Dim name = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
        Dim status = reader.ReadByte()
        If (status And 2) = 2 Then Throw New ArgumentException("The parameterized query expects the parameter '" & name & "', which was not supplied.")
        output = (status And 1) = 1
        Dim type = reader.ReadByte()
        Dim value As Object = DBNull.Value
        If type = &H26 Then
            reader.ReadByte()
            Dim bytes = reader.ReadBytes(reader.ReadByte())
            If bytes.Length > 0 Then value = New BigInteger(bytes).ToString()
        ElseIf type = &HE7 Then
            reader.ReadBytes(7)
            Dim length = reader.ReadUInt16()
            If length <> &HFFFF Then value = Encoding.Unicode.GetString(reader.ReadBytes(length))
        Else
            Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
        End If
        Return New NpgsqlParameter(name, NpgsqlDbType.Unknown) With {.Value = value}
    End Function

    ' The T-SQL that this project sends and PostgreSQL reads otherwise: a three-part name in another
    ' database (NOMDB.dbo.ViewCalendarioQV is the table ViewCalendarioQV in the schema nomdb), and
    ' YEAR(), MONTH() and DAY().
    Private Shared Function Translate(sql As String) As String
        sql = Regex.Replace(sql, "\b(\w+)\.dbo\.", "$1.")
        Return Regex.Replace(sql, "\b(YEAR|MONTH|DAY)\(([^()]*)\)", "CAST(date_part('$1', $2) AS int)", RegexOptions.IgnoreCase)
    End Function

    ' Each result is sent as a result set, or, when the call has OUTPUT parameters, as their
    ' values taken from its row; each ends in a DONE token with its row count.
    Private Sub Execute(sql As String, parameters As List(Of NpgsqlParameter), outputs As List(Of String), doneToken As Byte)
        Using command As New NpgsqlCommand(Translate(sql), _db)
            command.Parameters.AddRange(parameters.ToArray())
            Using reader = command.ExecuteReader()
                Do
                    Dim count As Long = reader.RecordsAffected
                    If reader.FieldCount > 0 Then count = If(outputs.Count > 0, WriteOutputs(reader, outputs), WriteResult(reader))
                    Done(doneToken, &H11, count)
                Loop While reader.NextResult()
            End Using
        End Using
    End Sub

    Private Function WriteResult(reader As NpgsqlDataReader) As Long
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim types(reader.FieldCount - 1) As Type, scales(reader.FieldCount - 1) As Integer
        _w.Write(CByte(&H81))
        _w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            Dim column = i
            types(i) = reader.GetFieldType(i)
            scales(i) = rows.Select(Function(row) DecimalScale(row(column))).DefaultIfEmpty(0).Max()
            _w.Write(0)
            _w.Write(CUShort(1))
            WriteTypeInfo(types(i), scales(i))
            WriteBVarChar(reader.GetName(i))
        Next
        For Each row In rows
            _w.Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                WriteValue(types(i), scales(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' RETURNVALUE tokens: the OUTPUT parameters by their ordinal and name, each with the value of
    ' the row's column of the same name.
    Private Function WriteOutputs(reader As NpgsqlDataReader, outputs As List(Of String)) As Long
        reader.Read()
        For ordinal = 0 To outputs.Count - 1
            Dim column = reader.GetOrdinal(outputs(ordinal).TrimStart("@"c))
            Dim value = reader.GetValue(column)
            Dim type = reader.GetFieldType(column), scale = DecimalScale(value)
            _w.Write(CByte(&HAC))
            _w.Write(CUShort(ordinal))
            WriteBVarChar(outputs(ordinal))
            _w.Write(CByte(1))
            _w.Write(0)
            _w.Write(CUShort(1))
            WriteTypeInfo(type, scale)
            WriteValue(type, scale, value)
        Next
        Return 1
    End Function

    Private Shared Function DecimalScale(value As Object) As Integer
        Return If(TypeOf value Is Decimal, (Decimal.GetBits(CDec(value))(3) >> 16) And 255, 0)
    End Function

    ' int and bigint as INTN, numeric as DECIMALN (precision 38), date as DATEN, the rest as
    ' NVARCHAR text.
    Private Sub WriteTypeInfo(type As Type, scale As Integer)
        Select Case Type.GetTypeCode(type)
            Case TypeCode.Int32 : _w.Write(New Byte() {&H26, 4})
            Case TypeCode.Int64 : _w.Write(New Byte() {&H26, 8})
            Case TypeCode.Decimal : _w.Write(New Byte() {&H6A, 17, 38, scale})
            Case TypeCode.DateTime : _w.Write(CByte(&H28))
            Case Else
                _w.Write(CByte(&HE7))
                _w.Write(CUShort(8000))
                _w.Write(Collation)
        End Select
    End Sub

    Private Sub WriteValue(type As Type, scale As Integer, value As Object)
        Dim code = Type.GetTypeCode(type)
        If value Is DBNull.Value Then
            If code = TypeCode.Int32 OrElse code = TypeCode.Int64 OrElse code = TypeCode.Decimal OrElse code = TypeCode.DateTime Then
                _w.Write(CByte(0))
            Else
                _w.Write(CUShort(&HFFFF))
            End If
            Return
        End If
        Select Case code
            Case TypeCode.Int32
                _w.Write(CByte(4))
                _w.Write(CInt(value))
            Case TypeCode.Int64
                _w.Write(CByte(8))
                _w.Write(CLng(value))
            Case TypeCode.Decimal
                ' Sign (1 positive), then the digits at the column's scale as a 16-byte integer.
                Dim digits = Math.Abs(CDec(value)).ToString("F" & scale, CultureInfo.InvariantCulture).Replace(".", "")
                Dim bytes = BigInteger.Parse(digits).ToByteArray()
                Array.Resize(bytes, 16)
                _w.Write(CByte(17))
                _w.Write(CByte(If(CDec(value) < 0, 0, 1)))
                _w.Write(bytes)
            Case TypeCode.DateTime
                ' Days since 0001-01-01 in 3 bytes.
                Dim days = (CDate(value).Date - Date.MinValue).Days
                _w.Write(CByte(3))
                _w.Write(CUShort(days And &HFFFF))
                _w.Write(CByte(days >> 16))
            Case Else
                Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                _w.Write(CUShort(bytes.Length))
                _w.Write(bytes)
        End Select
    End Sub

    ' ERROR token: number 50000, state 1, class 16 (SqlClient raises a SqlException), the message,
    ' empty server and procedure names, line 1.
    Private Sub WriteError(message As String)
        _w.Write(CByte(&HAA))
        _w.Write(CUShort(14 + message.Length * 2))
        _w.Write(50000)
        _w.Write(New Byte() {1, 16})
        _w.Write(CUShort(message.Length))
        _w.Write(Encoding.Unicode.GetBytes(message))
        WriteBVarChar("")
        WriteBVarChar("")
        _w.Write(1)
    End Sub

    ' DONE, DONEPROC or DONEINPROC: status (0x10: the count is valid, 0x01: more follows, 0x02:
    ' error), current command, row count.
    Private Sub Done(token As Byte, status As Integer, count As Long)
        _w.Write(token)
        _w.Write(CUShort(status))
        _w.Write(CUShort(0))
        _w.Write(count)
    End Sub

    Private Sub WriteBVarChar(text As String)
        _w.Write(CByte(text.Length))
        _w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Class
