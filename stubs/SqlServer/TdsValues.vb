' SQL Server stand-in: TDS data types — result columns and values the server writes, and the
' typed RPC parameter values the client sends (TYPE_INFO + value) decoded to .NET values.
Imports System.Globalization
Imports System.Text

Public Module TdsValues
    ' SQL_Latin1_General_CP1_CI_AS
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly BaseDate As New DateTime(1900, 1, 1)
    Private ReadOnly Ansi As Encoding = GetAnsi()

    Private Function GetAnsi() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    ' ---- writing (COLMETADATA / ROW / RETURNVALUE) ----

    ' Text longer than NVARCHAR(4000) holds goes as NVARCHAR(MAX) (PLP).
    Public Function NeedsMax(value As Object) As Boolean
        Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso ToText(value).Length > 4000
    End Function

    Public Sub WriteTypeInfo(w As TdsWriter, type As ColumnType, isMax As Boolean)
        Select Case type
            Case ColumnType.Int : w.U8(&H26) : w.U8(4)
            Case ColumnType.BigInt : w.U8(&H26) : w.U8(8)
            Case ColumnType.Bit : w.U8(&H68) : w.U8(1)
            Case ColumnType.Money : w.U8(&H6E) : w.U8(8)
            Case ColumnType.Float : w.U8(&H6D) : w.U8(8)
            Case ColumnType.DateTime : w.U8(&H6F) : w.U8(8)
            Case Else
                w.U8(&HE7)
                w.U16(If(isMax, &HFFFF, 8000))
                ' Every column that is not one of the six fixed kinds is declared NVARCHAR, with
                ' 8000 bytes or MAX and this one fixed collation. SQL Server would report each
                ' column's own type and collation.
                w.Bytes(Collation)
        End Select
    End Sub

    Public Sub WriteValue(w As TdsWriter, type As ColumnType, value As Object, isMax As Boolean)
        If value Is Nothing OrElse IsDBNull(value) Then
            If type <> ColumnType.VarChar Then
                w.U8(0)
            ElseIf isMax Then
                w.I64(-1)
            Else
                w.U16(&HFFFF)
            End If
            Return
        End If
        Select Case type
            Case ColumnType.Int
                w.U8(4) : w.I32(CInt(ToWhole(value)))
            Case ColumnType.BigInt
                w.U8(8) : w.I64(ToWhole(value))
            Case ColumnType.Bit
                w.U8(1) : w.U8(If(ToBool(value), 1, 0))
            Case ColumnType.Money
                Dim m = CLng(Math.Round(ToDecimal(value) * 10000D))
                w.U8(8) : w.I32(CInt(m >> 32)) : w.U32(CUInt(m And &HFFFFFFFFL))
            Case ColumnType.Float
                w.U8(8) : w.F64(ToDouble(value))
            Case ColumnType.DateTime
                Dim dt = ToDate(value)
                Dim days = (dt.Date - BaseDate).Days
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                w.U8(8) : w.I32(days) : w.U32(CUInt(ticks))
            Case Else
                Dim b = Encoding.Unicode.GetBytes(ToText(value))
                If isMax Then
                    w.I64(b.Length)
                    If b.Length > 0 Then w.U32(CUInt(b.Length)) : w.Bytes(b)
                    w.U32(0)
                Else
                    w.U16(b.Length) : w.Bytes(b)
                End If
        End Select
    End Sub

    ' ---- conversions of whatever the engine hands over to the column's type ----

    Private Function ToDecimal(v As Object) As Decimal
        If TypeOf v Is String Then Return Decimal.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        Return Convert.ToDecimal(v, Inv)
    End Function

    Private Function ToWhole(v As Object) As Long
        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return Convert.ToInt64(v)
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return CLng(Math.Truncate(Convert.ToDouble(v)))
        Return CLng(Decimal.Truncate(ToDecimal(v)))
    End Function

    Private Function ToDouble(v As Object) As Double
        If TypeOf v Is String Then Return Double.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        Return Convert.ToDouble(v, Inv)
    End Function

    Private Function ToBool(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
        End If
        Return ToDecimal(v) <> 0D
    End Function

    Private Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
        If TypeOf v Is String Then Return DateTime.Parse(CStr(v).Trim(), Inv, DateTimeStyles.AllowWhiteSpaces)
        Return BaseDate.AddDays(ToDouble(v))
    End Function

    Public Function ToText(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(CType(v, Byte()))
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, Inv)
        Return v.ToString()
    End Function

    ' ---- reading RPC parameter values: TYPE_INFO then the value ----

    Public Function ReadValue(r As TdsReader) As Object
        Dim type = r.U8()
        Select Case type
            Case &H30 : Return r.U8()                       ' INT1
            Case &H32 : Return r.U8() <> 0                  ' BIT
            Case &H34 : Return r.I16()                      ' INT2
            Case &H38 : Return r.I32()                      ' INT4
            Case &H7F : Return r.I64()                      ' INT8
            Case &H3B : Return BitConverter.ToSingle(r.Bytes(4), 0)  ' FLT4
            Case &H3E : Return BitConverter.ToDouble(r.Bytes(8), 0)  ' FLT8
            Case &H3C : Return ReadMoney(r, 8)              ' MONEY
            Case &H7A : Return ReadMoney(r, 4)              ' MONEY4
            Case &H3D : Return ReadDateTime(r, 8)           ' DATETIME
            Case &H3A : Return ReadDateTime(r, 4)           ' DATETIM4
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24         ' INTN BITN FLTN MONEYN DATETIMN GUID
                r.U8()                                      ' max length
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Select Case len
                            Case 1 : Return r.U8()
                            Case 2 : Return r.I16()
                            Case 4 : Return r.I32()
                            Case Else : Return r.I64()
                        End Select
                    Case &H68 : Return r.U8() <> 0
                    Case &H6D
                        If len = 4 Then Return BitConverter.ToSingle(r.Bytes(4), 0)
                        Return BitConverter.ToDouble(r.Bytes(8), 0)
                    Case &H6E : Return ReadMoney(r, len)
                    Case &H6F : Return ReadDateTime(r, len)
                    Case Else : Return New Guid(r.Bytes(16))
                End Select
            Case &H6A, &H6C                                 ' DECIMALN NUMERICN
                r.U8() : r.U8()                             ' max length, precision
                Dim scale = r.U8()
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim positive = r.U8() = 1
                Dim mag(15) As Byte
                Buffer.BlockCopy(r.Bytes(len - 1), 0, mag, 0, len - 1)
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), Not positive, scale)
            Case &H28                                       ' DATEN
                If r.U8() = 0 Then Return DBNull.Value
                Return DateTime.MinValue.AddDays(ReadUInt(r, 3))
            Case &H29, &H2A, &H2B                           ' TIMEN DATETIME2N DATETIMEOFFSETN
                Dim scale = r.U8()
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time = New TimeSpan(ReadUInt(r, timeLen) * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return time
                Dim dt = DateTime.MinValue.AddDays(ReadUInt(r, 3)).Add(time)
                If type = &H2A Then Return dt
                Dim offset = TimeSpan.FromMinutes(r.I16())
                Return New DateTimeOffset(dt.Add(offset), offset)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD          ' BIGVARCHAR BIGCHAR NVARCHAR NCHAR BIGVARBINARY BIGBINARY
                Dim maxLen = r.U16()
                If type <> &HA5 AndAlso type <> &HAD Then r.Bytes(5)   ' collation
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim len = r.U16()
                    data = If(len = &HFFFF, Nothing, r.Bytes(len))
                End If
                Return Decode(type, data)
            Case &H23, &H63, &H22                           ' TEXT NTEXT IMAGE
                r.I32()                                     ' max length
                If type <> &H22 Then r.Bytes(5)             ' collation
                Dim len = r.I32()
                Return Decode(type, If(len = -1, Nothing, r.Bytes(len)))
            Case Else
                ' Parameter types not listed here, such as xml or sql_variant, are refused. SQL
                ' Server accepts them as RPC parameters.
                Throw New NotSupportedException("parameter type 0x" & type.ToString("X2") & " is not supported")
        End Select
    End Function

    Private Function Decode(type As Byte, data As Byte()) As Object
        If data Is Nothing Then Return DBNull.Value
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            ' Non-Unicode text is always decoded with code page 1252 here, because the collation
            ' bytes skipped above are never read. SQL Server instead decodes such text with the
            ' code page of the collation the client sent.
            Case &HA7, &HAF, &H23 : Return Ansi.GetString(data)
            Case Else : Return data
        End Select
    End Function

    Private Function ReadPlp(r As TdsReader) As Byte()
        If r.I64() = -1 Then Return Nothing
        Dim ms As New IO.MemoryStream()
        Do
            Dim chunk = CInt(r.U32())
            If chunk = 0 Then Exit Do
            ms.Write(r.Bytes(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function

    Private Function ReadUInt(r As TdsReader, count As Integer) As Long
        Dim v As Long = 0
        For i = 0 To count - 1
            v = v Or (CLng(r.U8()) << (8 * i))
        Next
        Return v
    End Function

    Private Function ReadMoney(r As TdsReader, len As Integer) As Decimal
        If len = 4 Then Return r.I32() / 10000D
        Dim hi = CLng(r.I32())
        Dim lo = CLng(r.U32())
        Return ((hi << 32) Or lo) / 10000D
    End Function

    Private Function ReadDateTime(r As TdsReader, len As Integer) As DateTime
        If len = 4 Then
            Dim d = r.U16()
            Return BaseDate.AddDays(d).AddMinutes(r.U16())
        End If
        Dim days = r.I32()
        Dim ticks = r.U32()
        Return BaseDate.AddDays(days).AddTicks(CLng(Math.Round(ticks * CDbl(TimeSpan.TicksPerSecond) / 300)))
    End Function
End Module
