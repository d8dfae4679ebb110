' SQL Server stand-in: T-SQL value conversions and the T-SQL built-in functions, registered on
' each SQLite connection (collation TSQL, LIKE, dates, CONVERT, string functions).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

' The T-SQL type of a value or expression as the engine tracks it.
Public Enum TType
    Unknown
    Int
    BigInt
    Bit
    Money
    Float
    DateTime
    Text
End Enum

' A T-SQL error raised while running a statement.
Public Class TsqlException
    Inherits Exception
    Public Number As Integer
    Public Severity As Integer = 16
    Public Sub New(number As Integer, message As String, Optional severity As Integer = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

Public Module TsqlValues
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const IsoFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly Cmp As CompareInfo = CultureInfo.InvariantCulture.CompareInfo
    Private ReadOnly BaseDate As New Date(1900, 1, 1)

    ' Maps a T-SQL type name (without length) to the engine type.
    Public Function TypeOfName(name As String) As TType
        If name Is Nothing Then Return TType.Unknown
        Dim n = name.ToLowerInvariant().Trim()
        Dim p = n.IndexOf("("c)
        If p >= 0 Then n = n.Substring(0, p).Trim()
        Select Case n
            Case "int", "integer", "smallint", "tinyint" : Return TType.Int
            Case "bigint" : Return TType.BigInt
            Case "bit" : Return TType.Bit
            ' decimal and numeric share the Money type and are held as Double, with ToStorage
            ' rounding to four places. SQL Server stores money and decimal exactly as fixed-point
            ' values.
            Case "money", "smallmoney", "decimal", "numeric", "dec" : Return TType.Money
            Case "float", "real", "double" : Return TType.Float
            ' date, time and datetime all map to one DateTime type here. A date therefore keeps a
            ' time part, and a time gets the 1900-01-01 date. SQL Server keeps these as distinct
            ' types.
            Case "datetime", "smalldatetime", "date", "datetime2", "time" : Return TType.DateTime
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "uniqueidentifier" : Return TType.Text
            Case Else : Return TType.Unknown
        End Select
    End Function

    Public Function IsNumeric(t As TType) As Boolean
        Return t = TType.Int OrElse t = TType.BigInt OrElse t = TType.Bit OrElse t = TType.Money OrElse t = TType.Float
    End Function

    Public Function ColumnTypeOf(t As TType) As ColumnType
        Select Case t
            Case TType.Int : Return ColumnType.Int
            Case TType.BigInt : Return ColumnType.BigInt
            Case TType.Bit : Return ColumnType.Bit
            Case TType.Money : Return ColumnType.Money
            Case TType.Float : Return ColumnType.Float
            Case TType.DateTime : Return ColumnType.DateTime
            Case Else : Return ColumnType.VarChar
        End Select
    End Function

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ' T-SQL text comparison: case-insensitive, trailing spaces ignored.
    Public Function CompareText(a As String, b As String) As Integer
        Return Cmp.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), CompareOptions.IgnoreCase)
    End Function

    ' Parses the date texts SQL Server accepts (us_english, mdy) as the code sends them.
    Public Function ParseDate(s As String, ByRef d As Date) As Boolean
        s = s.Trim()
        If s = "" Then d = BaseDate : Return True
        ' Text such as 13/1/2020 fails M/d/yyyy but still parses through the d/M/yyyy formats. SQL
        ' Server under us_english mdy rejects it.
        Dim fmts = {"yyyyMMdd", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
                    "yyyyMMdd HH:mm:ss.fff", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff",
                    "yyyy-MM-dd HH:mm:ss.ff", "yyyy-MM-dd HH:mm:ss.f",
                    "M/d/yyyy", "M/d/yyyy H:mm", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "M/d/yyyy h:mm tt",
                    "M-d-yyyy", "M.d.yyyy", "M/d/yy",
                    "H:mm", "H:mm:ss", "H:mm:ss.fff", "MMM d yyyy h:mmtt", "MMM d yyyy",
                    "d/M/yyyy", "d/M/yyyy H:mm", "d/M/yyyy H:mm:ss"}
        If Date.TryParseExact(s, fmts, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then
            If s.Length <= 12 AndAlso s.Contains(":") AndAlso Not s.Contains("-") AndAlso Not s.Contains("/") Then
                d = BaseDate.Add(d.TimeOfDay)
            End If
            Return True
        End If
        Return False
    End Function

    Public Function DateToIso(d As Date) As String
        Return d.ToString(IsoFormat, Inv)
    End Function

    Public Function IsoToDate(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Date Then Return v
        If TypeOf v Is String Then
            Dim d As Date
            If ParseDate(CStr(v), d) Then Return d
            Throw New TsqlException(241, "Conversion failed when converting date and/or time from character string.")
        End If
        Dim x = ToDouble(v)
        Return BaseDate.AddDays(x)
    End Function

    Public Function ToDouble(v As Object) As Double
        If TypeOf v Is Long Then Return CDbl(CLng(v))
        If TypeOf v Is Double Then Return CDbl(v)
        If TypeOf v Is Integer Then Return CDbl(CInt(v))
        If TypeOf v Is Decimal Then Return CDbl(CDec(v))
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        If TypeOf v Is Date Then Return (CDate(v) - BaseDate).TotalDays
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            If s = "" Then Return 0
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
            ' The message always names int, whatever the conversion target. SQL Server names the
            ' actual target type, and a failed conversion to float raises error 8114 instead of
            ' 245.
            Throw New TsqlException(245, "Conversion failed when converting the varchar value '" & CStr(v) & "' to data type int.")
        End If
        Return Convert.ToDouble(v, Inv)
    End Function

    Public Function ToLong(v As Object) As Long
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Integer Then Return CInt(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            If s = "" Then Return 0
            Dim l As Long
            If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
            Throw New TsqlException(245, "Conversion failed when converting the varchar value '" & CStr(v) & "' to data type int.")
        End If
        Return CLng(Math.Truncate(ToDouble(v)))
    End Function

    ' Formats a number the way CONVERT(varchar, x) does for the given source type.
    Public Function NumberToText(v As Object, src As TType) As String
        If TypeOf v Is Long OrElse TypeOf v Is Integer Then
            If src = TType.Money Then Return CLng(v).ToString(Inv) & ".00"
            Return CLng(v).ToString(Inv)
        End If
        Dim d = ToDouble(v)
        If src = TType.Money Then Return Math.Round(d, 2, MidpointRounding.AwayFromZero).ToString("0.00", Inv)
        If src = TType.Int OrElse src = TType.BigInt OrElse src = TType.Bit Then Return CLng(Math.Truncate(d)).ToString(Inv)
        Return d.ToString("G15", Inv)
    End Function

    ' Converts a value (.NET or SQLite storage form) to the storage form of a T-SQL type:
    ' Long for integers, Double for money/float, ISO text for dates, String for text.
    Public Function ToStorage(v As Object, t As TType, Optional length As Integer = -1, Optional src As TType = TType.Unknown) As Object
        If IsNull(v) Then Return DBNull.Value
        Select Case t
            Case TType.Int, TType.BigInt
                If TypeOf v Is Date Then Return CLng(Math.Floor(ToDouble(v)))
                If TypeOf v Is String AndAlso src = TType.DateTime Then Return CLng(Math.Floor(ToDouble(IsoToDate(v))))
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim()
                    Dim l As Long
                    If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
                    Dim d As Double
                    If s.Contains(".") AndAlso Double.TryParse(s, NumberStyles.Float, Inv, d) AndAlso t = TType.Int Then
                        Throw New TsqlException(245, "Conversion failed when converting the varchar value '" & CStr(v) & "' to data type int.")
                    End If
                    Return ToLong(v)
                End If
                Return ToLong(v)
            Case TType.Bit
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim()
                    If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return 1L
                    If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return 0L
                End If
                Return If(ToDouble(v) <> 0, 1L, 0L)
            Case TType.Money
                If TypeOf v Is String AndAlso src = TType.DateTime Then Return ToDouble(IsoToDate(v))
                Return Math.Round(ToDouble(v), 4, MidpointRounding.AwayFromZero)
            Case TType.Float
                If TypeOf v Is String AndAlso src = TType.DateTime Then Return ToDouble(IsoToDate(v))
                Return ToDouble(v)
            Case TType.DateTime
                If TypeOf v Is Date Then Return DateToIso(CDate(v))
                Return DateToIso(CDate(IsoToDate(v)))
            Case TType.Text
                Dim s As String
                If TypeOf v Is String Then
                    If src = TType.DateTime Then
                        s = DateToText(CDate(IsoToDate(v)), 0)
                    Else
                        s = CStr(v)
                    End If
                ElseIf TypeOf v Is Date Then
                    s = DateToText(CDate(v), 0)
                ElseIf TypeOf v Is Boolean Then
                    s = If(CBool(v), "1", "0")
                ElseIf TypeOf v Is Decimal Then
                    s = CDec(v).ToString(Inv)
                Else
                    s = NumberToText(v, src)
                End If
                If length > 0 AndAlso s.Length > length Then s = s.Substring(0, length)
                Return s
            Case Else
                If TypeOf v Is Date Then Return DateToIso(CDate(v))
                If TypeOf v Is Integer Then Return CLng(CInt(v))
                If TypeOf v Is Decimal Then Return CDbl(CDec(v))
                If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
                If TypeOf v Is Short Then Return CLng(CShort(v))
                If TypeOf v Is Byte Then Return CLng(CByte(v))
                If TypeOf v Is Single Then Return CDbl(CSng(v))
                Return v
        End Select
    End Function

    ' Converts a stored value to what the client receives for a column type.
    Public Function ToClient(v As Object, c As ColumnType) As Object
        If IsNull(v) Then Return DBNull.Value
        Select Case c
            Case ColumnType.Int : Return CInt(ToLong(v))
            Case ColumnType.BigInt : Return ToLong(v)
            Case ColumnType.Bit : Return ToDouble(v) <> 0
            Case ColumnType.Money : Return CDec(Math.Round(ToDouble(v), 4, MidpointRounding.AwayFromZero))
            Case ColumnType.Float : Return ToDouble(v)
            Case ColumnType.DateTime
                Try
                    Return IsoToDate(v)
                Catch ex As TsqlException
                    Return DBNull.Value
                End Try
            Case Else
                If TypeOf v Is String Then Return v
                If TypeOf v Is Double Then Return CDbl(v).ToString("G15", Inv)
                If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
                Return Convert.ToString(v, Inv)
        End Select
    End Function

    ' CONVERT(varchar, date, style) for the styles the code uses.
    Public Function DateToText(d As Date, style As Integer) As String
        Select Case style
            Case 112 : Return d.ToString("yyyyMMdd", Inv)
            Case 108, 8 : Return d.ToString("HH:mm:ss", Inv)
            Case 103 : Return d.ToString("dd/MM/yyyy", Inv)
            Case 3 : Return d.ToString("dd/MM/yy", Inv)
            Case 101 : Return d.ToString("MM/dd/yyyy", Inv)
            Case 1 : Return d.ToString("MM/dd/yy", Inv)
            Case 102 : Return d.ToString("yyyy.MM.dd", Inv)
            Case 2 : Return d.ToString("yy.MM.dd", Inv)
            Case 104 : Return d.ToString("dd.MM.yyyy", Inv)
            Case 4 : Return d.ToString("dd.MM.yy", Inv)
            Case 120, 20 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Case 121, 21 : Return d.ToString(IsoFormat, Inv)
            ' Every style not listed above falls back to the style 0 text, including valid SQL
            ' Server styles such as 100, 110 or 111. SQL Server formats those by their own
            ' patterns and raises an error for an invalid style number.
            Case Else
                Return d.ToString("MMM dd yyyy", Inv).Replace(" 0", "  ") & " " & d.ToString("h:mmtt", Inv).PadLeft(7)
        End Select
    End Function

    Public Function DateFromText(s As String, style As Integer) As Date
        Dim d As Date
        Select Case style
            Case 103, 3, 104, 4
                Dim f = If(style >= 100, "d/M/yyyy", "d/M/yy")
                If Date.TryParseExact(s.Trim().Replace(".", "/").Replace("-", "/"), {f, f & " H:mm", f & " H:mm:ss"}, Inv, DateTimeStyles.None, d) Then Return d
        End Select
        If ParseDate(s, d) Then Return d
        Throw New TsqlException(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    ' The T-SQL CONVERT/CAST: target type name (with length), value, style, source type.
    Public Function ConvertValue(typeName As String, v As Object, style As Integer, src As TType) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim t = TypeOfName(typeName)
        Dim len = -1
        Dim p = typeName.IndexOf("("c)
        If p > 0 Then
            Dim inner = typeName.Substring(p + 1).TrimEnd(")"c).Split(","c)(0).Trim()
            If Not Integer.TryParse(inner, len) Then len = -1
        ElseIf t = TType.Text Then
            len = 30
        End If
        If src = TType.Unknown AndAlso TypeOf v Is String AndAlso style <> 0 AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$") Then src = TType.DateTime
        If t = TType.Text Then
            Dim s As String
            If src = TType.DateTime OrElse TypeOf v Is Date Then
                s = DateToText(CDate(IsoToDate(v)), style)
            ElseIf TypeOf v Is String Then
                s = CStr(v)
            ElseIf src = TType.Money AndAlso style = 2 Then
                s = ToDouble(v).ToString("0.0000", Inv)
            ElseIf src = TType.Money AndAlso style = 1 Then
                s = ToDouble(v).ToString("#,##0.00", Inv)
            Else
                s = NumberToText(v, src)
            End If
            ' Over-long text is cut to the length here. SQL Server returns * when an int converted
            ' to a too-short varchar does not fit.
            If len > 0 AndAlso s.Length > len Then s = s.Substring(0, len)
            Return s
        End If
        If t = TType.DateTime AndAlso TypeOf v Is String AndAlso src <> TType.DateTime Then
            Dim d = DateFromText(CStr(v), style)
            ' Seconds are dropped here. SQL Server's smalldatetime rounds to the nearest minute,
            ' so 10:15:45 becomes 10:16 there but 10:15 in this stub.
            If typeName.ToLowerInvariant().StartsWith("smalldatetime") Then d = New Date(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0)
            Return DateToIso(d)
        End If
        If t = TType.Money AndAlso typeName.IndexOf(","c) > 0 Then
            Dim sc = typeName.Substring(typeName.IndexOf(","c) + 1).TrimEnd(")"c).Trim()
            Dim scale As Integer
            If Integer.TryParse(sc, scale) Then Return Math.Round(ToDouble(v), scale, MidpointRounding.AwayFromZero)
        End If
        If t = TType.Money AndAlso (typeName.ToLowerInvariant().StartsWith("decimal") OrElse typeName.ToLowerInvariant().StartsWith("numeric")) AndAlso p < 0 Then
            Return CDbl(Math.Round(ToDouble(v), 0, MidpointRounding.AwayFromZero))
        End If
        Return ToStorage(v, t, len, src)
    End Function

    Private ReadOnly LikeCache As New Concurrent.ConcurrentDictionary(Of String, Regex)

    ' T-SQL LIKE: % _ [set] [^set], case-insensitive.
    Public Function TsqlLike(pattern As String, value As String, escape As String) As Boolean
        Dim key = pattern & ChrW(0) & escape
        Dim rx As Regex = Nothing
        If Not LikeCache.TryGetValue(key, rx) Then
            Dim sb As New StringBuilder("^")
            Dim i = 0
            While i < pattern.Length
                Dim c = pattern(i)
                If escape <> "" AndAlso c = escape(0) AndAlso i + 1 < pattern.Length Then
                    sb.Append(Regex.Escape(pattern(i + 1).ToString()))
                    i += 2
                    Continue While
                End If
                Select Case c
                    Case "%"c : sb.Append(".*")
                    Case "_"c : sb.Append(".")
                    Case "["c
                        Dim j = pattern.IndexOf("]"c, i + 1)
                        If j < 0 Then
                            sb.Append("\[")
                        Else
                            Dim body = pattern.Substring(i + 1, j - i - 1)
                            Dim neg = body.StartsWith("^")
                            If neg Then body = body.Substring(1)
                            sb.Append("[").Append(If(neg, "^", "")).Append(body.Replace("\", "\\")).Append("]")
                            i = j
                        End If
                    Case Else : sb.Append(Regex.Escape(c.ToString()))
                End Select
                i += 1
            End While
            sb.Append(" *$")
            rx = New Regex(sb.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
            LikeCache(key) = rx
        End If
        Return rx.IsMatch(value)
    End Function

    Private Function PartOf(p As String) As String
        ' Only day, mi and dw are accepted, and anything else raises error 155. SQL Server also
        ' accepts year, month, hour, second and the other dateparts, plus abbreviations such as
        ' dd, n and minute.
        Select Case p.ToLowerInvariant().Trim("'"c)
            Case "d", "day" : Return "d"
            Case "mi" : Return "n"
            Case "dw" : Return "dw"
            Case Else : Throw New TsqlException(155, "'" & p & "' is not a recognized datepart option.")
        End Select
    End Function

    Public Function DateAdd(part As String, n As Object, d As Object) As Object
        If IsNull(n) OrElse IsNull(d) Then Return DBNull.Value
        Dim dt = CDate(IsoToDate(d))
        Dim k = ToDouble(n)
        Dim i = CInt(Math.Truncate(k))
        Select Case PartOf(part)
            Case "d", "dw" : dt = dt.AddDays(i)
            Case "n" : dt = dt.AddMinutes(i)
        End Select
        Return DateToIso(dt)
    End Function

    Public Function DateDiff(part As String, a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        Dim x = CDate(IsoToDate(a)), y = CDate(IsoToDate(b))
        Select Case PartOf(part)
            Case "d", "dw" : Return CLng((y.Date - x.Date).TotalDays)
            Case Else : Return CLng(Math.Floor((Trunc(y, TimeSpan.TicksPerMinute) - Trunc(x, TimeSpan.TicksPerMinute)) / TimeSpan.TicksPerMinute))
        End Select
    End Function

    Private Function Trunc(d As Date, unit As Long) As Double
        Return CDbl(d.Ticks - d.Ticks Mod unit)
    End Function

    Public Function DatePart(part As String, d As Object) As Object
        If IsNull(d) Then Return DBNull.Value
        Dim dt = CDate(IsoToDate(d))
        Select Case PartOf(part)
            Case "d" : Return CLng(dt.Day)
            Case "n" : Return CLng(dt.Minute)
            Case "dw" : Return CLng(CInt(dt.DayOfWeek) + 1)
        End Select
        Return DBNull.Value
    End Function

    Private Function TxtOf(v As Object) As String
        If IsNull(v) Then Return Nothing
        If TypeOf v Is String Then Return CStr(v)
        Return ToStorage(v, TType.Text).ToString()
    End Function

    ' Registers the collation and the T-SQL functions on a new connection.
    ' udf: runs a user scalar function (name, args) through the interpreter.
    Public Sub RegisterFunctions(cn As SqliteConnection, udf As Func(Of Object(), Object), getdate As Func(Of Object))
        cn.CreateCollation("TSQL", Function(a As String, b As String) CompareText(a, b))
        cn.CreateFunction("like", Function(p As Object, v As Object) As Object
                                      If IsNull(p) OrElse IsNull(v) Then Return DBNull.Value
                                      Return If(TsqlLike(TxtOf(p), TxtOf(v), ""), 1L, 0L)
                                  End Function)
        cn.CreateFunction("like", Function(p As Object, v As Object, e As Object) As Object
                                      If IsNull(p) OrElse IsNull(v) Then Return DBNull.Value
                                      Return If(TsqlLike(TxtOf(p), TxtOf(v), If(TxtOf(e), "")), 1L, 0L)
                                  End Function)
        cn.CreateFunction("t_getdate", Function() getdate())
        cn.CreateFunction("t_dateadd", Function(p As Object, n As Object, d As Object) DateAdd(TxtOf(p), n, d))
        cn.CreateFunction("t_datediff", Function(p As Object, a As Object, b As Object) DateDiff(TxtOf(p), a, b))
        cn.CreateFunction("t_datepart", Function(p As Object, d As Object) DatePart(TxtOf(p), d))
        cn.CreateFunction("t_convert", Function(t As Object, v As Object, st As Object, src As Object) ConvertValue(TxtOf(t), v, If(IsNull(st), 0, CInt(ToLong(st))), CType(CInt(ToLong(src)), TType)))
        cn.CreateFunction("t_todate", Function(v As Object) ToStorage(v, TType.DateTime))
        cn.CreateFunction("t_num", Function(v As Object) As Object
                                       If IsNull(v) Then Return DBNull.Value
                                       If TypeOf v Is String Then
                                           Dim l As Long
                                           If Long.TryParse(CStr(v).Trim(), NumberStyles.AllowLeadingSign, Inv, l) Then Return l
                                           Dim d As Double
                                           If Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, d) Then Return d
                                           If CStr(v).Trim() = "" Then Return 0L
                                           Return v
                                       End If
                                       Return v
                                   End Function)
        cn.CreateFunction("t_add", Function(a As Object, b As Object) As Object
                                       If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
                                       If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
                                       If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
                                       Return ToDouble(a) + ToDouble(b)
                                   End Function)
        cn.CreateFunction("t_substring", Function(v As Object, st As Object, ln As Object) As Object
                                             If IsNull(v) OrElse IsNull(st) OrElse IsNull(ln) Then Return DBNull.Value
                                             Dim s = TxtOf(v)
                                             Dim a = ToLong(st), n = ToLong(ln)
                                             Dim e = a + n
                                             ' A negative length gives an empty string through the
                                             ' e <= a check. SQL Server's SUBSTRING raises an
                                             ' invalid length error for a negative length.
                                             If a < 1 Then a = 1
                                             If e > s.Length + 1 Then e = s.Length + 1
                                             If e <= a Then Return ""
                                             Return s.Substring(CInt(a - 1), CInt(e - a))
                                         End Function)
        cn.CreateFunction("t_right", Function(v As Object, n As Object) As Object
                                         If IsNull(v) OrElse IsNull(n) Then Return DBNull.Value
                                         Dim s = TxtOf(v), k = CInt(ToLong(n))
                                         ' A negative count gives an empty string here. SQL
                                         ' Server's RIGHT raises an invalid length error for it.
                                         Return If(k >= s.Length, s, s.Substring(s.Length - Math.Max(k, 0)))
                                     End Function)
        cn.CreateFunction("t_len", Function(v As Object) As Object
                                       If IsNull(v) Then Return DBNull.Value
                                       Return CLng(TxtOf(v).TrimEnd(" "c).Length)
                                   End Function)
        cn.CreateFunction("t_datalength", Function(v As Object) As Object
                                              If IsNull(v) Then Return DBNull.Value
                                              ' Gives the character count for strings and 8 for
                                              ' every other value. SQL Server's DATALENGTH counts
                                              ' bytes by type, for example 4 for int and two per
                                              ' character for nvarchar.
                                              If TypeOf v Is String Then Return CLng(CStr(v).Length)
                                              Return 8L
                                          End Function)
        cn.CreateFunction("t_round", Function(v As Object, n As Object, f As Object) As Object
                                         If IsNull(v) OrElse IsNull(n) Then Return DBNull.Value
                                         Dim d = ToDouble(v), k = CInt(ToLong(n))
                                         Dim m = Math.Pow(10, k)
                                         Dim r As Double
                                         If Not IsNull(f) AndAlso ToLong(f) <> 0 Then
                                             r = Math.Truncate(d * m) / m
                                         Else
                                             r = Math.Round(CDec(d) * CDec(m), MidpointRounding.AwayFromZero) / m
                                         End If
                                         If TypeOf v Is Long Then Return CLng(r)
                                         Return r
                                     End Function)
        cn.CreateFunction("t_charindex", Function(f As Object, v As Object, st As Object) As Object
                                             If IsNull(f) OrElse IsNull(v) Then Return DBNull.Value
                                             Dim s = TxtOf(v), a = If(IsNull(st), 1, Math.Max(1, CInt(ToLong(st))))
                                             If a > s.Length Then Return 0L
                                             ' An empty search string gives the start position,
                                             ' since IndexOf finds "" at once. SQL Server's
                                             ' CHARINDEX returns 0 for it. Matching is always
                                             ' case-insensitive here, while SQL Server follows the
                                             ' collation.
                                             Return CLng(s.IndexOf(TxtOf(f), a - 1, StringComparison.OrdinalIgnoreCase) + 1)
                                         End Function)
        cn.CreateFunction("t_replace", Function(v As Object, f As Object, r As Object) As Object
                                           If IsNull(v) OrElse IsNull(f) OrElse IsNull(r) Then Return DBNull.Value
                                           If TxtOf(f) = "" Then Return TxtOf(v)
                                           Return TxtOf(v).Replace(TxtOf(f), TxtOf(r), StringComparison.OrdinalIgnoreCase)
                                       End Function)
        cn.CreateFunction("t_replicate", Function(v As Object, n As Object) As Object
                                             If IsNull(v) OrElse IsNull(n) Then Return DBNull.Value
                                             Dim k = ToLong(n)
                                             If k < 0 Then Return DBNull.Value
                                             Return String.Concat(Enumerable.Repeat(TxtOf(v), CInt(k)))
                                         End Function)
        cn.CreateFunction("t_space", Function(n As Object) As Object
                                         If IsNull(n) Then Return DBNull.Value
                                         ' A negative count gives an empty string here. SQL
                                         ' Server's SPACE returns NULL for it.
                                         Return New String(" "c, CInt(Math.Max(0, ToLong(n))))
                                     End Function)
        cn.CreateFunction("t_str", Function(v As Object, l As Object, d As Object) As Object
                                       If IsNull(v) Then Return DBNull.Value
                                       Dim ln = If(IsNull(l), 10, CInt(ToLong(l))), dc = If(IsNull(d), 0, CInt(ToLong(d)))
                                       Dim s = Math.Round(ToDouble(v), dc, MidpointRounding.AwayFromZero).ToString("F" & dc, Inv)
                                       If s.Length > ln Then Return New String("*"c, ln)
                                       Return s.PadLeft(ln)
                                   End Function)
        cn.CreateFunction("t_upper", Function(v As Object) As Object
                                         If IsNull(v) Then Return DBNull.Value
                                         Return TxtOf(v).ToUpperInvariant()
                                     End Function)
        cn.CreateFunction("t_lower", Function(v As Object) As Object
                                         If IsNull(v) Then Return DBNull.Value
                                         Return TxtOf(v).ToLowerInvariant()
                                     End Function)
        cn.CreateFunction("t_ltrim", Function(v As Object) As Object
                                         If IsNull(v) Then Return DBNull.Value
                                         Return TxtOf(v).TrimStart(" "c)
                                     End Function)
        cn.CreateFunction("t_rtrim", Function(v As Object) As Object
                                         If IsNull(v) Then Return DBNull.Value
                                         Return TxtOf(v).TrimEnd(" "c)
                                     End Function)
        cn.CreateFunction("t_char", Function(v As Object) As Object
                                        If IsNull(v) Then Return DBNull.Value
                                        ' Any code is turned into a UTF-16 character. SQL Server's
                                        ' CHAR returns NULL outside 0 to 255.
                                        Return ChrW(CInt(ToLong(v))).ToString()
                                    End Function)
        cn.CreateFunction("t_isnumeric", Function(v As Object) As Object
                                             If IsNull(v) Then Return 0L
                                             If Not TypeOf v Is String Then Return 1L
                                             Dim d As Double
                                             ' Only text that Double.TryParse accepts counts as
                                             ' numeric. SQL Server's ISNUMERIC also returns 1 for
                                             ' some non-numbers, such as a lone currency sign like
                                             ' $.
                                             Return If(Double.TryParse(CStr(v).Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, Inv, d) AndAlso CStr(v).Trim() <> "", 1L, 0L)
                                         End Function)
        cn.CreateFunction("t_isdate", Function(v As Object) As Object
                                          If IsNull(v) Then Return 0L
                                          Dim d As Date
                                          Return If(TypeOf v Is String AndAlso CStr(v).Trim() <> "" AndAlso ParseDate(CStr(v), d), 1L, 0L)
                                      End Function)
        cn.CreateFunction("t_div", Function(a As Object, b As Object) As Object
                                       If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
                                       If ToDouble(b) = 0 Then Throw New TsqlException(8134, "Divide by zero error encountered.")
                                       If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) \ CLng(b)
                                       Return ToDouble(a) / ToDouble(b)
                                   End Function)
        cn.CreateFunction("t_fdiv", Function(a As Object, b As Object) As Object
                                        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
                                        If ToDouble(b) = 0 Then Throw New TsqlException(8134, "Divide by zero error encountered.")
                                        Return ToDouble(a) / ToDouble(b)
                                    End Function)
        cn.CreateFunction("t_udf", udf)
    End Sub
End Module
