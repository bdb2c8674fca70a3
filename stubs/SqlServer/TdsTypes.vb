' TDS data types: reading parameter TYPE_INFO and values sent by SqlClient,
' writing TYPE_INFO and values for result columns and output parameters.

Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>
''' Converts between TDS type descriptions and values in both directions. Read parses a TYPE_INFO
''' from the stream, and ReadValue uses that description to choose the length prefix (PLP chunks,
''' 2-byte, 4-byte, fixed or 1-byte) before Decode maps the bytes to a .NET value. For replies,
''' ForOutput turns a parsed type into its nullable or max-length form, and WriteInfo and WriteValue
''' then write that description and its value in the same order.
''' </summary>
Friend Class TypeInfo
    ' TDS type codes
    Public Const NULLTYPE As Byte = &H1F
    Public Const IMAGE As Byte = &H22, TEXT As Byte = &H23, GUIDTYPE As Byte = &H24, INTN As Byte = &H26
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DTOFFSETN As Byte = &H2B
    Public Const INT1 As Byte = &H30, BIT As Byte = &H32, INT2 As Byte = &H34, INT4 As Byte = &H38
    Public Const DATETIM4 As Byte = &H3A, FLT4 As Byte = &H3B, MONEY As Byte = &H3C, DATETIMETYPE As Byte = &H3D
    Public Const FLT8 As Byte = &H3E, NTEXT As Byte = &H63, BITN As Byte = &H68, DECIMALN As Byte = &H6A
    Public Const NUMERICN As Byte = &H6C, FLTN As Byte = &H6D, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F
    Public Const MONEY4 As Byte = &H7A, INT8 As Byte = &H7F
    Public Const BIGVARBIN As Byte = &HA5, BIGVARCHR As Byte = &HA7, BIGBINARY As Byte = &HAD, BIGCHAR As Byte = &HAF
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, XML As Byte = &HF1

    ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Code As Byte
    Public Size As Integer        ' length byte or maximum length in bytes; &HFFFF = max (PLP)
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte() = DefaultCollation

    Public Sub New(code As Byte, Optional size As Integer = 0, Optional precision As Byte = 0, Optional scale As Byte = 0)
        Me.Code = code : Me.Size = size : Me.Precision = precision : Me.Scale = scale
    End Sub

    Public Function IsUShortLen() As Boolean
        Return Code = BIGVARBIN OrElse Code = BIGVARCHR OrElse Code = BIGBINARY OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR
    End Function

    Public Function IsPlp() As Boolean
        Return Code = XML OrElse (IsUShortLen() AndAlso Size = &HFFFF)
    End Function

    Public Function IsLong() As Boolean
        Return Code = TEXT OrElse Code = NTEXT OrElse Code = IMAGE
    End Function

    Public Function HasCollation() As Boolean
        Return Code = BIGVARCHR OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR OrElse Code = TEXT OrElse Code = NTEXT
    End Function

    Public Function IsBinary() As Boolean
        Return Code = BIGVARBIN OrElse Code = BIGBINARY OrElse Code = IMAGE
    End Function

    Private Shared Function FixedSize(code As Byte) As Integer
        Select Case code
            Case NULLTYPE : Return 0
            Case INT1, BIT : Return 1
            Case INT2 : Return 2
            Case INT4, DATETIM4, FLT4, MONEY4 : Return 4
            Case MONEY, DATETIMETYPE, FLT8, INT8 : Return 8
        End Select
        Return -1
    End Function

    Private Shared Function TimeLength(scale As Integer) As Integer
        If scale <= 2 Then Return 3
        If scale <= 4 Then Return 4
        Return 5
    End Function

    ' ---------------------------------------------------------------- reading

    Public Shared Function Read(r As BinaryReader) As TypeInfo
        Dim t As New TypeInfo(r.ReadByte())
        Dim fs = FixedSize(t.Code)
        If fs >= 0 Then t.Size = fs : Return t
        Select Case t.Code
            Case GUIDTYPE, INTN, BITN, FLTN, MONEYN, DATETIMN
                t.Size = r.ReadByte()
            Case DECIMALN, NUMERICN
                t.Size = r.ReadByte() : t.Precision = r.ReadByte() : t.Scale = r.ReadByte()
            Case DATEN
                t.Size = 3
            Case TIMEN, DATETIME2N, DTOFFSETN
                t.Scale = r.ReadByte()
            Case TEXT, NTEXT, IMAGE
                t.Size = r.ReadInt32()
                If t.HasCollation() Then t.Collation = r.ReadBytes(5)
            Case XML
                If r.ReadByte() <> 0 Then
                    r.ReadBytes(r.ReadByte() * 2) : r.ReadBytes(r.ReadByte() * 2) : r.ReadBytes(r.ReadUInt16() * 2)
                End If
                t.Size = &HFFFF
            Case Else
                If Not t.IsUShortLen() Then Throw New NotSupportedException("TDS type 0x" & t.Code.ToString("X2") & " is not supported")
                t.Size = r.ReadUInt16()
                If t.HasCollation() Then t.Collation = r.ReadBytes(5)
        End Select
        Return t
    End Function

    ' Reads a value of this type; returns DBNull, String, Byte(), or a .NET number/date value.
    Public Function ReadValue(r As BinaryReader) As Object
        Dim data As Byte()
        If IsPlp() Then
            If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
            Dim ms As New MemoryStream()
            Do
                Dim n = r.ReadUInt32()
                If n = 0 Then Exit Do
                ms.Write(r.ReadBytes(CInt(n)))
            Loop
            data = ms.ToArray()
        ElseIf IsUShortLen() Then
            Dim n = r.ReadUInt16()
            If n = &HFFFF Then Return DBNull.Value
            data = r.ReadBytes(n)
        ElseIf IsLong() Then
            Dim n = r.ReadInt32()
            If n = -1 Then Return DBNull.Value
            data = r.ReadBytes(n)
        ElseIf FixedSize(Code) >= 0 Then
            data = r.ReadBytes(Size)
            If Code = NULLTYPE Then Return DBNull.Value
        Else
            Dim n = r.ReadByte()
            If n = 0 Then Return DBNull.Value
            data = r.ReadBytes(n)
        End If
        Return Decode(data)
    End Function

    Private Function Decode(b As Byte()) As Object
        Select Case Code
            Case NVARCHAR, NCHAR, NTEXT, XML : Return Encoding.Unicode.GetString(b)
            ' Char data is decoded as Latin-1 whatever the Collation field holds, whereas SQL
            ' Server uses the collation's code page, so bytes that the two code pages map
            ' differently give different text here.
            Case BIGVARCHR, BIGCHAR, TEXT : Return Encoding.Latin1.GetString(b)
            Case BIGVARBIN, BIGBINARY, IMAGE : Return b
            Case GUIDTYPE : Return New Guid(b)
            Case BIT, BITN : Return b(0) <> 0
            Case FLT4 : Return BitConverter.ToSingle(b, 0)
            Case FLT8 : Return BitConverter.ToDouble(b, 0)
            Case FLTN : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case INT1, INT2, INT4, INT8, INTN
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case MONEY, MONEY4, MONEYN
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Dim v = (CLng(BitConverter.ToInt32(b, 0)) << 32) Or CLng(BitConverter.ToUInt32(b, 4))
                Return v / 10000D
            Case DATETIMETYPE, DATETIM4, DATETIMN
                If b.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Dim ticks = CLng(Math.Round(BitConverter.ToUInt32(b, 4) * 10000000.0 / 300.0 / 10000.0)) * 10000L
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(ticks)
            Case DATEN : Return DateTime.MinValue.AddDays(ReadInt(b, 0, 3))
            Case TIMEN : Return TimeFromBytes(b, 0, b.Length)
            Case DATETIME2N
                Dim tl = b.Length - 3
                Return DateTime.MinValue.AddDays(ReadInt(b, tl, 3)).Add(TimeFromBytes(b, 0, tl))
            Case DTOFFSETN
                Dim tl = b.Length - 5
                Dim utc = DateTime.MinValue.AddDays(ReadInt(b, tl, 3)).Add(TimeFromBytes(b, 0, tl))
                Dim off = TimeSpan.FromMinutes(BitConverter.ToInt16(b, tl + 3))
                Return New DateTimeOffset(utc.Add(off), off)
            Case DECIMALN, NUMERICN
                Dim mag(15) As Byte
                Array.Copy(b, 1, mag, 0, b.Length - 1)
                ' A magnitude wider than 96 bits comes back as a Double, so digits that SQL Server
                ' keeps for decimal(38) are rounded away; narrower values stay exact as Decimal.
                If BitConverter.ToInt32(mag, 12) <> 0 Then
                    Dim bi = New BigInteger(mag, isUnsigned:=True)
                    Return If(b(0) = 0, -1, 1) * CDbl(bi) / Math.Pow(10, Scale)
                End If
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), b(0) = 0, Scale)
        End Select
        Throw New NotSupportedException("TDS type 0x" & Code.ToString("X2") & " is not supported")
    End Function

    Private Shared Function ReadInt(b As Byte(), start As Integer, len As Integer) As Long
        Dim v As Long = 0
        For i = len - 1 To 0 Step -1
            v = (v << 8) Or b(start + i)
        Next
        Return v
    End Function

    Private Function TimeFromBytes(b As Byte(), start As Integer, len As Integer) As TimeSpan
        Return New TimeSpan(ReadInt(b, start, len) * CLng(Math.Pow(10, 7 - Scale)))
    End Function

    ' ---------------------------------------------------------------- writing

    ' The type used to send a value back: fixed and legacy long types become their nullable/max forms.
    Public Function ForOutput() As TypeInfo
        Dim t = DirectCast(MemberwiseClone(), TypeInfo)
        Select Case Code
            Case INT1, INT2, INT4, INT8 : t.Code = INTN
            Case BIT : t.Code = BITN
            Case FLT4, FLT8 : t.Code = FLTN
            Case MONEY, MONEY4 : t.Code = MONEYN
            Case DATETIMETYPE, DATETIM4 : t.Code = DATETIMN
            Case NTEXT, XML : t.Code = NVARCHAR : t.Size = &HFFFF
            Case TEXT : t.Code = BIGVARCHR : t.Size = &HFFFF
            Case IMAGE : t.Code = BIGVARBIN : t.Size = &HFFFF
            Case NULLTYPE : t.Code = NVARCHAR : t.Size = 8000
        End Select
        If t.Code = NUMERICN Then t.Code = DECIMALN
        If t.Code = DECIMALN Then t.Size = 17
        Return t
    End Function

    Public Sub WriteInfo(w As BinaryWriter)
        w.Write(Code)
        Select Case Code
            Case GUIDTYPE, INTN, BITN, FLTN, MONEYN, DATETIMN
                w.Write(CByte(Size))
            Case DECIMALN, NUMERICN
                w.Write(CByte(17)) : w.Write(Precision) : w.Write(Scale)
            Case DATEN
            Case TIMEN, DATETIME2N, DTOFFSETN
                w.Write(Scale)
            Case Else
                w.Write(CUShort(Size))
                If HasCollation() Then w.Write(Collation)
        End Select
    End Sub

    Public Sub WriteValue(w As BinaryWriter, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        If IsUShortLen() Then
            If isNull Then
                If IsPlp() Then w.Write(UInt64.MaxValue) Else w.Write(CUShort(&HFFFF))
                Return
            End If
            Dim b As Byte()
            If IsBinary() Then
                b = If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(ToText(v)))
            ElseIf Code = NVARCHAR OrElse Code = NCHAR Then
                b = Encoding.Unicode.GetBytes(ToText(v))
            Else
                ' Char output is encoded as Latin-1 whatever the Collation says, so characters
                ' outside Latin-1 are not carried as SQL Server would carry them under that
                ' collation's code page.
                b = Encoding.Latin1.GetBytes(ToText(v))
            End If
            If IsPlp() Then
                w.Write(CULng(b.Length))
                If b.Length > 0 Then w.Write(CUInt(b.Length)) : w.Write(b)
                w.Write(0UI)
            Else
                w.Write(CUShort(b.Length)) : w.Write(b)
            End If
            Return
        End If
        If isNull Then w.Write(CByte(0)) : Return
        Select Case Code
            Case INTN
                w.Write(CByte(Size))
                Select Case Size
                    Case 1 : w.Write(Convert.ToByte(v, CultureInfo.InvariantCulture))
                    Case 2 : w.Write(Convert.ToInt16(v, CultureInfo.InvariantCulture))
                    Case 4 : w.Write(Convert.ToInt32(v, CultureInfo.InvariantCulture))
                    Case Else : w.Write(Convert.ToInt64(v, CultureInfo.InvariantCulture))
                End Select
            Case BITN
                w.Write(CByte(1)) : w.Write(CByte(If(ToBool(v), 1, 0)))
            Case FLTN
                w.Write(CByte(Size))
                If Size = 4 Then w.Write(Convert.ToSingle(v, CultureInfo.InvariantCulture)) Else w.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture))
            Case MONEYN
                Dim m = CLng(Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture) * 10000D))
                w.Write(CByte(Size))
                If Size = 4 Then
                    w.Write(CInt(m))
                Else
                    w.Write(CInt(m >> 32)) : w.Write(CUInt(m And &HFFFFFFFFL))
                End If
            Case DATETIMN
                Dim d = ToDate(v)
                w.Write(CByte(Size))
                If Size = 4 Then
                    Dim mins = CInt(Math.Round(d.TimeOfDay.TotalMinutes))
                    w.Write(CUShort((d.Date - New DateTime(1900, 1, 1)).Days + mins \ 1440)) : w.Write(CUShort(mins Mod 1440))
                Else
                    Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                    Dim t = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                    If t >= 25920000L Then days += 1 : t = 0
                    w.Write(days) : w.Write(CUInt(t))
                End If
            Case GUIDTYPE
                Dim g = If(TypeOf v Is Guid, DirectCast(v, Guid), Guid.Parse(ToText(v)))
                w.Write(CByte(16)) : w.Write(g.ToByteArray())
            Case DECIMALN, NUMERICN
                Dim d = Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                Dim bits = Decimal.GetBits(Math.Abs(d))
                Dim mag As New BigInteger(0)
                For i = 2 To 0 Step -1
                    mag = (mag << 32) Or New BigInteger(CUInt(bits(i) And &HFFFFFFFFL))
                Next
                Dim curScale = (bits(3) >> 16) And &HFF
                If Scale > curScale Then mag *= BigInteger.Pow(10, Scale - curScale)
                If Scale < curScale Then mag = BigInteger.Divide(mag + BigInteger.Pow(10, curScale - Scale) / 2, BigInteger.Pow(10, curScale - Scale))
                Dim mb = mag.ToByteArray(isUnsigned:=True)
                Dim out(15) As Byte
                Array.Copy(mb, out, Math.Min(16, mb.Length))
                w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1))) : w.Write(out)
            Case DATEN
                w.Write(CByte(3)) : WriteInt(w, (ToDate(v).Date - DateTime.MinValue).Days, 3)
            Case TIMEN
                Dim tl = TimeLength(Scale)
                w.Write(CByte(tl)) : WriteTime(w, ToTime(v), tl)
            Case DATETIME2N
                Dim d = ToDate(v), tl = TimeLength(Scale)
                w.Write(CByte(tl + 3)) : WriteTime(w, d.TimeOfDay, tl) : WriteInt(w, (d.Date - DateTime.MinValue).Days, 3)
            Case DTOFFSETN
                Dim dto = If(TypeOf v Is DateTimeOffset, DirectCast(v, DateTimeOffset), New DateTimeOffset(DateTime.SpecifyKind(ToDate(v), DateTimeKind.Utc)))
                Dim u = dto.UtcDateTime, tl = TimeLength(Scale)
                w.Write(CByte(tl + 5)) : WriteTime(w, u.TimeOfDay, tl) : WriteInt(w, (u.Date - DateTime.MinValue).Days, 3)
                w.Write(CShort(dto.Offset.TotalMinutes))
            Case Else
                Throw New NotSupportedException("TDS type 0x" & Code.ToString("X2") & " is not supported")
        End Select
    End Sub

    Private Sub WriteTime(w As BinaryWriter, t As TimeSpan, len As Integer)
        WriteInt(w, t.Ticks \ CLng(Math.Pow(10, 7 - Scale)), len)
    End Sub

    Private Shared Sub WriteInt(w As BinaryWriter, v As Long, len As Integer)
        For i = 0 To len - 1
            w.Write(CByte((v >> (8 * i)) And &HFF))
        Next
    End Sub

    ' ---------------------------------------------------------------- conversions

    Public Shared Function ToText(v As Object) As String
        If TypeOf v Is String Then Return DirectCast(v, String)
        If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "1", "0")
        If TypeOf v Is DateTime Then
            Dim d = DirectCast(v, DateTime)
            Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss.FFFFFFF"), CultureInfo.InvariantCulture)
        End If
        If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFFzzz", CultureInfo.InvariantCulture)
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Single Then Return DirectCast(v, Single).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return Convert.ToHexString(DirectCast(v, Byte()))
        If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToBool(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return DirectCast(v, Boolean)
        If TypeOf v Is String Then
            Dim s = DirectCast(v, String).Trim().ToLowerInvariant()
            Return s = "1" OrElse s = "t" OrElse s = "true" OrElse s = "y" OrElse s = "yes" OrElse s = "on"
        End If
        Return Convert.ToDecimal(v, CultureInfo.InvariantCulture) <> 0
    End Function

    Private Shared Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then
            Dim d = DirectCast(v, DateTime)
            Return If(d.Kind = DateTimeKind.Utc, d.ToLocalTime(), d)
        End If
        If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset).LocalDateTime
        If TypeOf v Is DateOnly Then Return DirectCast(v, DateOnly).ToDateTime(TimeOnly.MinValue)
        Return DateTime.Parse(ToText(v), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToTime(v As Object) As TimeSpan
        If TypeOf v Is TimeSpan Then Return DirectCast(v, TimeSpan)
        If TypeOf v Is TimeOnly Then Return DirectCast(v, TimeOnly).ToTimeSpan()
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).TimeOfDay
        Return TimeSpan.Parse(ToText(v), CultureInfo.InvariantCulture)
    End Function
End Class
