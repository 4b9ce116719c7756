' Stand-in for Microsoft SQL Server (see README.md): TDS data types both ways.
' Outgoing: a PostgreSQL column type becomes one TDS type (TdsColumn). Incoming: a parameter or
' bulk-load value in any TDS type the client sends is read (TdsTypeInfo) and handed on as text.


Friend Enum ColKind
    Int
    Bit
    Float
    [Decimal]
    DateTime
    NVarChar
    VarBinary
End Enum

''' <summary>One result column as the stand-in describes it to the client.</summary>
Friend Class TdsColumn
    Public Name As String
    Public Kind As ColKind
    ''' <summary>Int/Float: byte size. NVarChar: characters, VarBinary: bytes; -1 = max.</summary>
    Public Size As Integer
    Public Precision As Integer = 38
    Public Scale As Integer
    Public Nullable As Boolean = True
    Public Identity As Boolean
    Public Updatable As Boolean = True
    ' browse-mode (key information) details
    Public TableNum As Integer
    Public IsKey As Boolean
    Public IsExpression As Boolean
    ''' <summary>PostgreSQL type name as Npgsql reports it.</summary>
    Public PgType As String

    ''' <summary>SQL Server's collation Latin1_General CI_AS (LCID 0x0409, sort id 52: code page 1252).</summary>
    Public Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    ''' <summary>Maps a PostgreSQL type name (with facets, as Npgsql's GetDataTypeName gives it).</summary>
    Public Shared Function FromPgType(name As String, pgType As String) As TdsColumn
        Dim c As New TdsColumn With {.Name = name, .PgType = pgType}
        Dim t As String = pgType.ToLowerInvariant()
        Dim m As Match
        If t = "integer" OrElse t = "int4" Then
            c.Kind = ColKind.Int : c.Size = 4
        ElseIf t = "bigint" OrElse t = "int8" Then
            c.Kind = ColKind.Int : c.Size = 8
        ElseIf t = "smallint" OrElse t = "int2" Then
            c.Kind = ColKind.Int : c.Size = 2
        ElseIf t = "boolean" OrElse t = "bool" Then
            c.Kind = ColKind.Bit : c.Size = 1
        ElseIf t = "double precision" OrElse t = "float8" Then
            c.Kind = ColKind.Float : c.Size = 8
        ElseIf t = "real" OrElse t = "float4" Then
            c.Kind = ColKind.Float : c.Size = 4
        ElseIf t.StartsWith("numeric") Then
            m = Regex.Match(t, "numeric\((\d+),\s*(\d+)\)")
            If m.Success AndAlso CInt(m.Groups(1).Value) <= 38 Then
                c.Kind = ColKind.Decimal
                c.Precision = CInt(m.Groups(1).Value)
                c.Scale = CInt(m.Groups(2).Value)
                c.Size = 17
            Else
                ' numeric without precision and scale: a float carries it
                c.Kind = ColKind.Float : c.Size = 8
            End If
        ElseIf t.StartsWith("timestamp") OrElse t = "date" Then
            c.Kind = ColKind.DateTime : c.Size = 8
        ElseIf t = "bytea" Then
            c.Kind = ColKind.VarBinary : c.Size = -1
        Else
            c.Kind = ColKind.NVarChar : c.Size = -1
            m = Regex.Match(t, "^character(?: varying)?\((\d+)\)$")
            If m.Success AndAlso CInt(m.Groups(1).Value) <= 4000 Then c.Size = CInt(m.Groups(1).Value)
        End If
        Return c
    End Function

    Public ReadOnly Property Flags As Integer
        Get
            Dim f As Integer = 0
            If Nullable Then f = f Or 1
            ' updatability 2 ("unknown"): not read-only
            If Updatable AndAlso Not IsExpression AndAlso Not Identity Then f = f Or 8
            If Identity Then f = f Or &H10
            Return f
        End Get
    End Property

    Public Sub WriteTypeInfo(w As TdsWriter)
        Select Case Kind
            Case ColKind.Int
                w.U8(&H26) : w.U8(Size)
            Case ColKind.Bit
                w.U8(&H68) : w.U8(1)
            Case ColKind.Float
                w.U8(&H6D) : w.U8(Size)
            Case ColKind.Decimal
                ' DECIMALN is always described and sent with length 17 and a 16-byte magnitude,
                ' whatever the precision; SQL Server itself uses 5, 9, 13 or 17 bytes as the
                ' precision grows.
                w.U8(&H6A) : w.U8(17) : w.U8(Precision) : w.U8(Scale)
            Case ColKind.DateTime
                w.U8(&H6F) : w.U8(8)
            Case ColKind.NVarChar
                w.U8(&HE7) : w.U16(If(Size < 0, &HFFFF, Size * 2)) : w.Bytes(Collation)
            Case ColKind.VarBinary
                w.U8(&HA5) : w.U16(If(Size < 0, &HFFFF, Size))
        End Select
    End Sub

    Public Shared Sub WriteColMetadata(w As TdsWriter, cols As IList(Of TdsColumn))
        w.U8(&H81)
        w.U16(cols.Count)
        For Each c In cols
            w.I32(0)            ' user type
            w.U16(c.Flags)
            c.WriteTypeInfo(w)
            w.BVarchar(c.Name)
        Next
    End Sub

    Private Shared ReadOnly s_base As New Date(1900, 1, 1)

    Public Sub WriteValue(w As TdsWriter, v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case Kind
            Case ColKind.Int
                If isNull Then w.U8(0) : Return
                w.U8(Size)
                Select Case Size
                    Case 2 : w.U16(CInt(Convert.ToInt16(v)))
                    Case 4 : w.I32(Convert.ToInt32(v))
                    Case Else : w.I64(Convert.ToInt64(v))
                End Select
            Case ColKind.Bit
                If isNull Then w.U8(0) : Return
                w.U8(1) : w.U8(If(Convert.ToBoolean(v), 1, 0))
            Case ColKind.Float
                If isNull Then w.U8(0) : Return
                w.U8(Size)
                If Size = 4 Then
                    w.Bytes(BitConverter.GetBytes(Convert.ToSingle(v)))
                Else
                    w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                End If
            Case ColKind.Decimal
                If isNull Then w.U8(0) : Return
                Dim d As Decimal = Decimal.Round(Convert.ToDecimal(v), Scale)
                Dim bi As BigInteger = BigInteger.Parse(Decimal.Round(d * CDec(Math.Pow(10, Scale)), 0).ToString("0", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                w.U8(17)
                w.U8(If(bi.Sign < 0, 0, 1))
                Dim mag() As Byte = BigInteger.Abs(bi).ToByteArray()
                Dim buf(15) As Byte
                Array.Copy(mag, buf, Math.Min(16, mag.Length))
                w.Bytes(buf)
            Case ColKind.DateTime
                If isNull Then w.U8(0) : Return
                Dim dt As Date
                If TypeOf v Is DateTimeOffset Then dt = CType(v, DateTimeOffset).DateTime Else dt = Convert.ToDateTime(v)
                Dim days As Integer = CInt((dt.Date - s_base).TotalDays)
                Dim ticks As Long = CLng(Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400L Then days += 1 : ticks = 0
                w.U8(8) : w.I32(days) : w.I32(CInt(ticks))
            Case ColKind.NVarChar, ColKind.VarBinary
                Dim b() As Byte = Nothing
                If Not isNull Then
                    If Kind = ColKind.VarBinary Then
                        b = CType(v, Byte())
                    Else
                        b = Encoding.Unicode.GetBytes(ToText(v))
                    End If
                End If
                If Size < 0 Then
                    If isNull Then w.I64(-1) : Return
                    w.I64(b.Length)
                    If b.Length > 0 Then w.I32(b.Length) : w.Bytes(b)
                    w.I32(0)
                Else
                    If isNull Then w.U16(&HFFFF) : Return
                    w.U16(b.Length) : w.Bytes(b)
                End If
        End Select
    End Sub

    Private Shared Function ToText(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        If TypeOf v Is Array Then
            Dim parts As New List(Of String)
            For Each o In CType(v, Array)
                parts.Add(If(o Is Nothing OrElse TypeOf o Is DBNull, "NULL", ToText(o)))
            Next
            Return "{" & String.Join(",", parts) & "}"
        End If
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The type as it is spelled in an "insert bulk" column list (for the log only).</summary>
    Public Overrides Function ToString() As String
        Return Name & " " & Kind.ToString() & "(" & Size & ")"
    End Function
End Class

''' <summary>TYPE_INFO of a value the client sends (RPC parameter or bulk-load column).</summary>
Friend Class TdsTypeInfo
    Public Id As Integer
    ''' <summary>0 fixed, 1 byte length, 2 ushort length, 4 long length (text/image), 8 PLP, 9 date/time with byte length.</summary>
    Public LenKind As Integer
    Public FixedLen As Integer
    Public Precision As Integer
    Public Scale As Integer
    Public Name As String

    Private Shared ReadOnly s_base1900 As New Date(1900, 1, 1)

    Public Shared Function Read(r As TdsReader, inColMetadata As Boolean) As TdsTypeInfo
        Dim ti As New TdsTypeInfo
        ti.Id = r.U8()
        Select Case ti.Id
            Case &H1F : ti.FixedLen = 0                         ' NULL
            Case &H30, &H32 : ti.FixedLen = 1                   ' INT1, BIT
            Case &H34 : ti.FixedLen = 2                         ' INT2
            Case &H38, &H3B, &H3A, &H7A : ti.FixedLen = 4       ' INT4, FLT4, DATETIM4, MONEY4
            Case &H7F, &H3E, &H3D, &H3C : ti.FixedLen = 8       ' INT8, FLT8, DATETIME, MONEY
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24             ' INTN BITN FLTN DATETIMN MONEYN GUID
                ti.LenKind = 1 : ti.FixedLen = r.U8()
            Case &H6A, &H6C                                     ' DECIMALN NUMERICN
                ti.LenKind = 1 : ti.FixedLen = r.U8() : ti.Precision = r.U8() : ti.Scale = r.U8()
            Case &H28                                           ' DATEN
                ti.LenKind = 9
            Case &H29, &H2A, &H2B                               ' TIMEN DATETIME2N DATETIMEOFFSETN
                ti.LenKind = 9 : ti.Scale = r.U8()
            Case &HA7, &HAF, &HE7, &HEF                         ' (N)VARCHAR, (N)CHAR
                Dim ml As Integer = r.U16()
                ' The five collation bytes of a character type are skipped unread, so the
                ' collation the client names has no effect on how its values are decoded later.
                r.Bytes(5)
                ti.LenKind = If(ml = &HFFFF, 8, 2)
            Case &HA5, &HAD                                     ' VARBINARY, BINARY
                Dim ml As Integer = r.U16()
                ti.LenKind = If(ml = &HFFFF, 8, 2)
            Case &H22, &H23, &H63                               ' IMAGE TEXT NTEXT
                r.I32()
                If ti.Id <> &H22 Then r.Bytes(5)
                If inColMetadata Then
                    Dim parts As Integer = r.U8()
                    For i As Integer = 1 To parts
                        r.UsVarchar()
                    Next
                End If
                ti.LenKind = 4
            Case &HF1                                           ' XML
                ' Schema information of a typed XML value is read and dropped, so the value is not
                ' validated against its schema collection as SQL Server would do.
                If r.U8() <> 0 Then r.BVarchar() : r.BVarchar() : r.UsVarchar()
                ti.LenKind = 8
            Case Else
                Throw New NotSupportedException("TDS type 0x" & ti.Id.ToString("X2") & " is not supported by the stand-in")
        End Select
        Return ti
    End Function

    ''' <summary>Reads one value; returns DBNull or a .NET value.</summary>
    Public Function ReadValue(r As TdsReader, inRow As Boolean) As Object
        Dim len As Integer
        Select Case LenKind
            Case 0
                len = FixedLen
            Case 1, 9
                len = r.U8()
                If len = 0 Then Return DBNull.Value
            Case 2
                len = r.U16()
                If len = &HFFFF Then Return DBNull.Value
            Case 4
                If inRow Then
                    Dim ptrLen As Integer = r.U8()
                    If ptrLen = 0 Then Return DBNull.Value
                    r.Bytes(ptrLen + 8)
                End If
                Dim l As UInteger = r.U32()
                If l = &HFFFFFFFFUI Then Return DBNull.Value
                len = CInt(l)
            Case 8
                Dim total As Long = r.I64()
                If total = -1 Then Return DBNull.Value
                Dim ms As New MemoryStream
                Do
                    Dim chunk As Integer = r.I32()
                    If chunk = 0 Then Exit Do
                    Dim b() As Byte = r.Bytes(chunk)
                    ms.Write(b, 0, b.Length)
                Loop
                Return Decode(ms.ToArray())
        End Select
        Return Decode(r.Bytes(len))
    End Function

    Private Function Decode(b() As Byte) As Object
        Select Case Id
            Case &H1F : Return DBNull.Value
            Case &H30 : Return CLng(b(0))
            Case &H32 : Return b(0) <> 0
            Case &H34, &H38, &H7F, &H26
                Select Case b.Length
                    Case 1 : Return CLng(b(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H68 : Return b(0) <> 0
            Case &H3B, &H3E, &H6D
                If b.Length = 4 Then Return CDbl(BitConverter.ToSingle(b, 0))
                Return BitConverter.ToDouble(b, 0)
            Case &H3C, &H7A, &H6E
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Dim hi As Long = BitConverter.ToInt32(b, 0)
                Dim lo As Long = BitConverter.ToUInt32(b, 4)
                Return ((hi << 32) Or lo) / 10000D
            Case &H3D, &H3A, &H6F
                If b.Length = 4 Then
                    Return s_base1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                End If
                Return s_base1900.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(b, 4) * TimeSpan.TicksPerSecond / 300.0)))
            Case &H6A, &H6C
                Dim mag(b.Length - 1) As Byte          ' little-endian magnitude plus a zero sign byte
                Array.Copy(b, 1, mag, 0, b.Length - 1)
                Dim bi As New BigInteger(mag)
                Dim s As String = bi.ToString(CultureInfo.InvariantCulture).PadLeft(Scale + 1, "0"c)
                If Scale > 0 Then s = s.Substring(0, s.Length - Scale) & "." & s.Substring(s.Length - Scale)
                Return If(b(0) = 0, "-", "") & s
            Case &H24 : Return New Guid(b)
            Case &H28 : Return New Date(1, 1, 1).AddDays(Int3(b, 0))
            Case &H29, &H2A, &H2B
                Dim tlen As Integer = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim units As Long = 0
                For i As Integer = tlen - 1 To 0 Step -1
                    units = (units << 8) Or b(i)
                Next
                Dim ticks As Long = CLng(units * Math.Pow(10, 7 - Scale))
                If Id = &H29 Then Return New Date(1900, 1, 1).AddTicks(ticks)
                Dim d As Date = New Date(1, 1, 1).AddDays(Int3(b, tlen)).AddTicks(ticks)
                If Id = &H2B Then Return New DateTimeOffset(d, TimeSpan.Zero).ToOffset(TimeSpan.FromMinutes(BitConverter.ToInt16(b, tlen + 3)))
                Return d
            Case &HA7, &HAF, &H23
                ' VARCHAR, CHAR and TEXT bytes are always decoded as code page 1252, whereas SQL
                ' Server reads them in the code page of the collation sent with the type.
                Return Latin1.GetString(b)
            Case &HE7, &HEF, &H63, &HF1
                Return Encoding.Unicode.GetString(b)
            Case Else
                Return b
        End Select
    End Function

    Private Shared Function Int3(b() As Byte, i As Integer) As Integer
        Return b(i) Or (CInt(b(i + 1)) << 8) Or (CInt(b(i + 2)) << 16)
    End Function

    Private Shared ReadOnly Property Latin1 As Encoding
        Get
            Try
                Return Encoding.GetEncoding(1252)
            Catch ex As Exception
                Return Encoding.GetEncoding("iso-8859-1")
            End Try
        End Get
    End Property

    ''' <summary>The value as PostgreSQL input text (sent with the unknown type, so the server
    ''' converts it to whatever the function argument or column needs).</summary>
    Public Shared Function ToPgText(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is String Then Return v
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFFzzz", CultureInfo.InvariantCulture)
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then
            Dim b() As Byte = CType(v, Byte())
            Dim sb As New StringBuilder("\x", 2 + b.Length * 2)
            For Each x In b
                sb.Append(x.ToString("x2"))
            Next
            Return sb.ToString()
        End If
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function
End Class
