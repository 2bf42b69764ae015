' T-SQL built-in functions as SQLite functions (registered per session connection, named tsql_*),
' with SQL Server semantics: CONVERT styles, DATEADD/DATEDIFF/DATEPART, string functions, the
' type-aware '+', and the catalogue functions (OBJECT_ID, COL_LENGTH, DB_NAME, SERVERPROPERTY ...).
' An error raised inside a function carries its SQL Server number as "[n] message".
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Module SqlFunctions
    Private Function Fail(number As Integer, msg As String) As Exception
        Return New Exception($"[{number}] {msg}")
    End Function

    Private Function IsNull(v As Object) As Boolean
        Return Values.IsNull(v)
    End Function

    Private Function Str(v As Object) As String
        Return Values.ToText(v)
    End Function

    Private Function Int(v As Object) As Integer
        Return CInt(Values.ToLong(v))
    End Function

    Public Sub Register(cn As SqliteConnection, s As Session)
        Dim f = Sub(name As String, fn As Func(Of Object(), Object))
                    cn.CreateFunction(Of Object)(name, Function(a As Object()) Out(fn(a)), False)
                End Sub
        f("tsql_add", Function(a) Add(a(0), a(1)))
        f("tsql_div", Function(a) Div(a(0), a(1)))
        f("tsql_convert", Function(a) Convert_(a(0), CStr(a(1)), If(IsNull(a(2)), -1, Int(a(2))), If(IsNull(a(3)), "", CStr(a(3))), Not IsNull(a(4)) AndAlso Int(a(4)) = 1))
        f("tsql_len", Function(a) If(IsNull(a(0)), Nothing, CObj(CLng(Str(a(0)).TrimEnd(" "c).Length))))
        f("tsql_datalength", Function(a) DataLength(a(0), If(a.Length > 1, Str(a(1)), "nvarchar")))
        f("tsql_left", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)), Nothing, CObj(Left(Str(a(0)), Int(a(1))))))
        f("tsql_right", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)), Nothing, CObj(Right(Str(a(0)), Int(a(1))))))
        f("tsql_substring", Function(a) Substring(a))
        f("tsql_charindex", Function(a) CharIndex(a))
        f("tsql_patindex", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)), Nothing, CObj(CLng(PatIndex(Str(a(0)), Str(a(1)))))))
        f("tsql_like", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)), Nothing, CObj(If(LikeRegex(Str(a(1)), If(a.Length > 2 AndAlso Not IsNull(a(2)), Str(a(2)), Nothing)).IsMatch(Str(a(0))), 1L, 0L))))
        f("tsql_stuff", Function(a) Stuff(a))
        ' As in SQL Server, a negative count gives NULL rather than an error.
        f("tsql_replicate", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)) OrElse Int(a(1)) < 0, Nothing, CObj(String.Concat(Enumerable.Repeat(Str(a(0)), Int(a(1)))))))
        f("tsql_space", Function(a) If(IsNull(a(0)), Nothing, CObj(New String(" "c, Math.Max(0, Int(a(0)))))))
        f("tsql_reverse", Function(a) If(IsNull(a(0)), Nothing, CObj(New String(Str(a(0)).Reverse().ToArray()))))
        f("tsql_concat", Function(a) String.Concat(a.Select(Function(x) If(IsNull(x), "", Str(x)))))
        f("tsql_concat_ws", Function(a) String.Join(Str(a(0)), a.Skip(1).Where(Function(x) Not IsNull(x)).Select(Function(x) Str(x))))
        f("tsql_quotename", Function(a) QuoteName(a))
        f("tsql_format", Function(a) Format(a))
        f("tsql_str", Function(a) StrFn(a))
        f("tsql_translate", Function(a) If(IsNull(a(0)), Nothing, CObj(Translate(Str(a(0)), Str(a(1)), Str(a(2))))))
        f("tsql_string_escape", Function(a) If(IsNull(a(0)), Nothing, CObj(Str(a(0)).Replace("\", "\\").Replace("""", "\"""))))
        f("tsql_dateadd", Function(a) If(IsNull(a(1)) OrElse IsNull(a(2)), Nothing, CObj(DateText(DateAdd(CStr(a(0)), CLng(Math.Truncate(Values.ToDouble(a(1)))), Values.ToDateTime(a(2))), False))))
        f("tsql_datediff", Function(a) If(IsNull(a(1)) OrElse IsNull(a(2)), Nothing, CObj(DateDiff(CStr(a(0)), Values.ToDateTime(a(1)), Values.ToDateTime(a(2))))))
        ' The same DateDiff result, a Long with no overflow check, serves both DATEDIFF and
        ' DATEDIFF_BIG here. SQL Server's DATEDIFF returns int and raises an overflow error when
        ' the difference does not fit.
        f("tsql_datediff_big", Function(a) If(IsNull(a(1)) OrElse IsNull(a(2)), Nothing, CObj(DateDiff(CStr(a(0)), Values.ToDateTime(a(1)), Values.ToDateTime(a(2))))))
        f("tsql_datepart", Function(a) If(IsNull(a(1)), Nothing, CObj(DatePart(CStr(a(0)), Values.ToDateTime(a(1))))))
        f("tsql_datename", Function(a) If(IsNull(a(1)), Nothing, CObj(DateName(CStr(a(0)), Values.ToDateTime(a(1))))))
        f("tsql_datetrunc", Function(a) If(IsNull(a(1)), Nothing, CObj(DateText(DateTrunc(CStr(a(0)), Values.ToDateTime(a(1))), False))))
        f("tsql_eomonth", Function(a)
                              If IsNull(a(0)) Then Return Nothing
                              Dim d = Values.ToDateTime(a(0)).AddMonths(If(a.Length > 1 AndAlso Not IsNull(a(1)), Int(a(1)), 0))
                              Return DateText(New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month)), True)
                          End Function)
        f("tsql_datefromparts", Function(a) If(a.Any(Function(x) IsNull(x)), Nothing, CObj(DateText(New Date(Int(a(0)), Int(a(1)), Int(a(2))), True))))
        f("tsql_datetimefromparts", Function(a) If(a.Take(3).Any(Function(x) IsNull(x)), Nothing, CObj(DateText(New Date(Int(a(0)), Int(a(1)), Int(a(2)), If(a.Length > 3, Int(a(3)), 0), If(a.Length > 4, Int(a(4)), 0), If(a.Length > 5, Int(a(5)), 0), If(a.Length > 6, Int(a(6)), 0)), False))))
        f("tsql_smalldatetimefromparts", Function(a) DateText(New Date(Int(a(0)), Int(a(1)), Int(a(2)), Int(a(3)), Int(a(4)), 0), False))
        f("tsql_isdate", Function(a)
                             Dim d As Date
                             Return If(Not IsNull(a(0)) AndAlso TypeOf a(0) Is String AndAlso Values.TryDate(a(0), d), 1L, 0L)
                         End Function)
        f("tsql_isnumeric", Function(a)
                                Dim d As Double
                                Return If(Not IsNull(a(0)) AndAlso (TypeOf a(0) IsNot String OrElse Double.TryParse(CStr(a(0)).Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, Values.Inv, d)), 1L, 0L)
                            End Function)
        ' NEWSEQUENTIALID gives a random GUID here. SQL Server generates values that increase on
        ' the machine.
        f("tsql_newid", Function(a) Guid.NewGuid().ToString().ToUpperInvariant())
        f("tsql_newsequentialid", Function(a) Guid.NewGuid().ToString().ToUpperInvariant())
        f("tsql_ceiling", Function(a) If(IsNull(a(0)), Nothing, If(TypeOf a(0) Is Long, a(0), CObj(Math.Ceiling(Values.ToDouble(a(0)))))))
        f("tsql_floor", Function(a) If(IsNull(a(0)), Nothing, If(TypeOf a(0) Is Long, a(0), CObj(Math.Floor(Values.ToDouble(a(0)))))))
        f("tsql_power", Function(a) If(IsNull(a(0)) OrElse IsNull(a(1)), Nothing, CObj(Math.Pow(Values.ToDouble(a(0)), Values.ToDouble(a(1))))))
        f("tsql_sqrt", Function(a) If(IsNull(a(0)), Nothing, CObj(Math.Sqrt(Values.ToDouble(a(0))))))
        f("tsql_square", Function(a) If(IsNull(a(0)), Nothing, CObj(Values.ToDouble(a(0)) * Values.ToDouble(a(0)))))
        f("tsql_log", Function(a) If(IsNull(a(0)), Nothing, CObj(If(a.Length > 1, Math.Log(Values.ToDouble(a(0)), Values.ToDouble(a(1))), Math.Log(Values.ToDouble(a(0)))))))
        f("tsql_log10", Function(a) If(IsNull(a(0)), Nothing, CObj(Math.Log10(Values.ToDouble(a(0))))))
        f("tsql_exp", Function(a) If(IsNull(a(0)), Nothing, CObj(Math.Exp(Values.ToDouble(a(0))))))
        f("tsql_pi", Function(a) Math.PI)
        ' A fresh random number comes back on every call, so each row gets its own value. SQL
        ' Server evaluates an unseeded RAND() once per reference in a query.
        f("tsql_rand", Function(a) Random.Shared.NextDouble())
        f("tsql_sign", Function(a) If(IsNull(a(0)), Nothing, If(TypeOf a(0) Is Long, CObj(CLng(Math.Sign(CLng(a(0))))), CObj(CDbl(Math.Sign(Values.ToDouble(a(0))))))))
        f("tsql_round", Function(a) Round(a))
        ' CHECKSUM here is the .NET string hash of the upper-cased values joined by "|", not SQL
        ' Server's algorithm. .NET randomizes string hashes per process, so the same input can
        ' give a different value after a restart.
        f("tsql_checksum", Function(a) CLng(String.Join("|", a.Select(Function(x) If(IsNull(x), "", Str(x).ToUpperInvariant()))).GetHashCode()))
        f("tsql_hashbytes", Function(a) HashBytes(a))
        cn.CreateAggregate(Of Long, Object)("tsql_checksum_agg", 0L, Function(acc As Long, a As Object()) acc Xor If(IsNull(a(0)), 0L, Values.ToLong(a(0))), Function(acc) CObj(acc))
        ' catalogue and session
        f("tsql_object_id", Function(a) ObjectIdOf(s, a))
        f("tsql_trigger_nestlevel", Function(a) Triggers.NestLevel(s, a))
        f("tsql_object_name", Function(a) ObjectNameOf(s, a))
        ' OBJECT_SCHEMA_NAME gives 'dbo' for any non-null id, even one that names no object. SQL
        ' Server returns NULL for an unknown id.
        f("tsql_object_schema_name", Function(a) If(IsNull(a(0)), Nothing, "dbo"))
        f("tsql_col_length", Function(a) ColLength(s, a))
        f("tsql_col_name", Function(a) ColName(s, a))
        f("tsql_db_name", Function(a) If(a.Length = 0 OrElse IsNull(a(0)), s.Database, Databases.NameOf_(Values.ToLong(a(0)))))
        f("tsql_db_id", Function(a) Databases.IdOf(If(a.Length = 0 OrElse IsNull(a(0)), s.Database, Str(a(0)).Trim("["c, "]"c))))
        f("tsql_schema_id", Function(a) If(a.Length = 0 OrElse IsNull(a(0)) OrElse Str(a(0)).Equals("dbo", StringComparison.OrdinalIgnoreCase), CObj(1L), Nothing))
        f("tsql_schema_name", Function(a) If(a.Length = 0 OrElse IsNull(a(0)) OrElse Values.ToLong(a(0)) = 1, CObj("dbo"), If(Values.ToLong(a(0)) = 4, CObj("sys"), Nothing)))
        f("tsql_type_id", Function(a) If(IsNull(a(0)), Nothing, CObj(CLng(If(SqlType.Parse(Str(a(0))), New SqlType("sql_variant")).SystemTypeId()))))
        f("tsql_type_name", Function(a) If(IsNull(a(0)), Nothing, SqlType.AllTypeNames.FirstOrDefault(Function(x) New SqlType(x).SystemTypeId() = Int(a(0)))))
        f("tsql_app_name", Function(a) s.AppName)
        f("tsql_host_name", Function(a) s.HostName)
        f("tsql_suser_sname", Function(a) s.UserName)
        f("tsql_suser_name", Function(a) s.UserName)
        f("tsql_original_login", Function(a) s.UserName)
        ' USER_NAME, USER_ID and SUSER_ID ignore their arguments and give fixed values. SQL Server
        ' looks up the named or current principal.
        f("tsql_user_name", Function(a) "dbo")
        f("tsql_user_id", Function(a) 1L)
        f("tsql_suser_id", Function(a) 1L)
        f("tsql_serverproperty", Function(a) ServerProperty(Str(a(0))))
        f("tsql_databasepropertyex", Function(a) DatabaseProperty(Str(a(0)), Str(a(1))))
        f("tsql_connectionproperty", Function(a) If(Str(a(0)).Equals("net_transport", StringComparison.OrdinalIgnoreCase), CObj("TCP"), If(Str(a(0)).Equals("client_net_address", StringComparison.OrdinalIgnoreCase), CObj("127.0.0.1"), Nothing)))
        ' SESSIONPROPERTY, IS_SRVROLEMEMBER, IS_MEMBER and HAS_PERMS_BY_NAME always give 1 and
        ' ignore their arguments. SQL Server checks the option, role or permission and can return
        ' 0 or NULL.
        f("tsql_sessionproperty", Function(a) 1L)
        f("tsql_is_srvrolemember", Function(a) 1L)
        f("tsql_is_member", Function(a) 1L)
        f("tsql_has_perms_by_name", Function(a) 1L)
        f("tsql_has_dbaccess", Function(a) If(Databases.PathOf(Str(a(0))) Is Nothing, Nothing, CObj(1L)))
        f("tsql_columnproperty", Function(a) ColumnProperty(s, a))
        f("tsql_objectproperty", Function(a) ObjectProperty(s, a))
        f("tsql_objectpropertyex", Function(a) ObjectProperty(s, a))
        ' INDEXPROPERTY always gives 0, whatever index or property is asked for.
        f("tsql_indexproperty", Function(a) 0L)
        f("tsql_ident_current", Function(a) IdentCurrent(s, Str(a(0))))
        ' IDENT_SEED and IDENT_INCR always give 1, even for a table declared with another seed or
        ' increment, and even for a table with no identity column, where SQL Server returns NULL.
        f("tsql_ident_seed", Function(a) 1L)
        f("tsql_ident_incr", Function(a) 1L)
    End Sub

    Private Function Out(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is Integer Then Return CLng(CInt(v))
        ' Decimals leave as doubles, so a value with more significant digits than a double holds
        ' loses them. SQL Server keeps decimal results exact.
        If TypeOf v Is Decimal Then Return CDbl(CDec(v))
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        Return v
    End Function

    ' ---------------- arithmetic ----------------

    Public Function Add(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        If TypeOf a Is String OrElse TypeOf b Is String Then Return Str(a) & Str(b)
        If TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then Return CType(a, Byte()).Concat(CType(b, Byte())).ToArray()
        If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
        Return Values.ToDouble(a) + Values.ToDouble(b)
    End Function

    Private Function Div(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        If Values.ToDouble(b) = 0 Then Throw Fail(8134, "Divide by zero error encountered.")
        If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) \ CLng(b)
        Return Values.ToDouble(a) / Values.ToDouble(b)
    End Function

    Private Function Round(a As Object()) As Object
        If IsNull(a(0)) Then Return Nothing
        Dim places = If(a.Length > 1 AndAlso Not IsNull(a(1)), Int(a(1)), 0)
        Dim trunc = a.Length > 2 AndAlso Not IsNull(a(2)) AndAlso Int(a(2)) <> 0
        If TypeOf a(0) Is Long AndAlso places >= 0 Then Return a(0)
        Dim d = Values.ToDecimal(a(0))
        Dim factor = CDec(Math.Pow(10, Math.Abs(places)))
        Dim r As Decimal
        If places >= 0 Then
            r = If(trunc, Decimal.Truncate(d * factor) / factor, Decimal.Round(d, Math.Min(places, 28), MidpointRounding.AwayFromZero))
        Else
            r = If(trunc, Decimal.Truncate(d / factor) * factor, Decimal.Round(d / factor, 0, MidpointRounding.AwayFromZero) * factor)
        End If
        If TypeOf a(0) Is Long Then Return CLng(r)
        Return CDbl(r)
    End Function

    ' ---------------- strings ----------------

    Private Function Left(s As String, n As Integer) As String
        If n < 0 Then Throw Fail(536, "Invalid length parameter passed to the left function.")
        Return If(n >= s.Length, s, s.Substring(0, n))
    End Function

    Private Function Right(s As String, n As Integer) As String
        If n < 0 Then Throw Fail(536, "Invalid length parameter passed to the right function.")
        Return If(n >= s.Length, s, s.Substring(s.Length - n))
    End Function

    Private Function Substring(a As Object()) As Object
        If IsNull(a(0)) OrElse IsNull(a(1)) OrElse IsNull(a(2)) Then Return Nothing
        Dim isBin = TypeOf a(0) Is Byte()
        Dim start = Int(a(1)), len = Int(a(2))
        If len < 0 Then Throw Fail(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.")
        Dim first = Math.Max(start, 1)
        Dim last = start + len - 1
        If isBin Then
            Dim b = CType(a(0), Byte())
            If last < first OrElse first > b.Length Then Return New Byte() {}
            Return b.Skip(first - 1).Take(Math.Min(last, b.Length) - first + 1).ToArray()
        End If
        Dim s = Str(a(0))
        If last < first OrElse first > s.Length Then Return ""
        Return s.Substring(first - 1, Math.Min(last, s.Length) - first + 1)
    End Function

    Private Function CharIndex(a As Object()) As Object
        If IsNull(a(0)) OrElse IsNull(a(1)) Then Return Nothing
        Dim find = Str(a(0)), s = Str(a(1))
        Dim start = If(a.Length > 2 AndAlso Not IsNull(a(2)), Math.Max(1, Int(a(2))), 1)
        If find = "" OrElse start > s.Length Then Return 0L
        Return CLng(s.IndexOf(find, start - 1, StringComparison.OrdinalIgnoreCase) + 1)
    End Function

    Private Function LikeRegex(pattern As String, escape As String) As Regex
        Dim sb As New StringBuilder("^")
        Dim i = 0
        While i < pattern.Length
            Dim c = pattern(i)
            If escape IsNot Nothing AndAlso escape.Length > 0 AndAlso c = escape(0) AndAlso i + 1 < pattern.Length Then
                sb.Append(Regex.Escape(pattern(i + 1).ToString())) : i += 2 : Continue While
            End If
            Select Case c
                Case "%"c : sb.Append(".*")
                Case "_"c : sb.Append(".")
                Case "["c
                    Dim close = pattern.IndexOf("]"c, i + 1)
                    If close < 0 Then
                        sb.Append("\[")
                    Else
                        Dim body = pattern.Substring(i + 1, close - i - 1)
                        If body.StartsWith("^") Then body = "^" & body.Substring(1).Replace("\", "\\") Else body = body.Replace("\", "\\")
                        sb.Append("[" & body & "]")
                        i = close
                    End If
                Case Else : sb.Append(Regex.Escape(c.ToString()))
            End Select
            i += 1
        End While
        sb.Append("$")
        Return New Regex(sb.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    Private Function PatIndex(pattern As String, s As String) As Integer
        Dim rx = LikeRegex(pattern, Nothing).ToString()
        rx = rx.Substring(1, rx.Length - 2)
        If rx.StartsWith(".*") Then rx = rx.Substring(2)
        If rx.EndsWith(".*") Then rx = rx.Substring(0, rx.Length - 2)
        Dim m = Regex.Match(s, rx, RegexOptions.IgnoreCase)
        Return If(m.Success, m.Index + 1, 0)
    End Function

    Private Function Stuff(a As Object()) As Object
        If IsNull(a(0)) OrElse IsNull(a(1)) OrElse IsNull(a(2)) Then Return Nothing
        Dim s = Str(a(0)), start = Int(a(1)), len = Int(a(2))
        If start < 1 OrElse start > s.Length + 1 OrElse len < 0 Then Return Nothing
        Dim repl = If(IsNull(a(3)), "", Str(a(3)))
        Return s.Substring(0, start - 1) & repl & s.Substring(Math.Min(s.Length, start - 1 + len))
    End Function

    Private Function QuoteName(a As Object()) As Object
        If IsNull(a(0)) Then Return Nothing
        Dim q = If(a.Length > 1 AndAlso Not IsNull(a(1)), Str(a(1)), "[")
        Dim s = Str(a(0))
        Select Case q
            Case "'" : Return "'" & s.Replace("'", "''") & "'"
            Case """" : Return """" & s.Replace("""", """""") & """"
            Case Else : Return "[" & s.Replace("]", "]]") & "]"
        End Select
    End Function

    ''' <summary>
    ''' SQL Server raises an error when the second and third arguments of TRANSLATE differ in
    ''' length. This stub instead uses only the first min(from, to) pairs, and it applies them one
    ''' after another over the whole string rather than all at once.
    ''' </summary>
    Private Function Translate(s As String, from As String, [to] As String) As String
        Dim sb As New StringBuilder(s)
        For i = 0 To Math.Min(from.Length, [to].Length) - 1
            sb.Replace(from(i), [to](i))
        Next
        Return sb.ToString()
    End Function

    Private Function Format(a As Object()) As Object
        If IsNull(a(0)) OrElse IsNull(a(1)) Then Return Nothing
        Dim fmt = Str(a(1))
        Dim culture As CultureInfo = CultureInfo.InvariantCulture
        Try
            If a.Length > 2 AndAlso Not IsNull(a(2)) Then culture = CultureInfo.GetCultureInfo(Str(a(2)))
        Catch
        End Try
        Dim d As Date
        If TypeOf a(0) Is String AndAlso Values.TryDate(a(0), d) Then Return d.ToString(fmt, culture)
        If TypeOf a(0) Is Long Then Return CLng(a(0)).ToString(fmt, culture)
        Return Values.ToDecimal(a(0)).ToString(fmt, culture)
    End Function

    Private Function StrFn(a As Object()) As Object
        If IsNull(a(0)) Then Return Nothing
        Dim len = If(a.Length > 1, Int(a(1)), 10), dec = If(a.Length > 2, Int(a(2)), 0)
        Dim s = Math.Round(Values.ToDouble(a(0)), dec, MidpointRounding.AwayFromZero).ToString("F" & dec.ToString(), Values.Inv)
        If s.Length > len Then Return New String("*"c, len)
        Return s.PadLeft(len)
    End Function

    Private Function DataLength(v As Object, typeName As String) As Object
        If IsNull(v) Then Return Nothing
        If TypeOf v Is Byte() Then Return CLng(CType(v, Byte()).Length)
        If TypeOf v Is Long Then Return If(typeName = "bigint", 8L, 4L)
        If TypeOf v Is Double Then Return 8L
        Dim s = Str(v)
        Return CLng(If(typeName = "varchar" OrElse typeName = "char" OrElse typeName = "text", Encoding.UTF8.GetByteCount(s), s.Length * 2))
    End Function

    Private Function HashBytes(a As Object()) As Object
        If IsNull(a(1)) Then Return Nothing
        Dim data = If(TypeOf a(1) Is Byte(), CType(a(1), Byte()), Encoding.Unicode.GetBytes(Str(a(1))))
        Select Case Str(a(0)).ToUpperInvariant()
            Case "MD5" : Return Security.Cryptography.MD5.HashData(data)
            Case "SHA1", "SHA" : Return Security.Cryptography.SHA1.HashData(data)
            Case "SHA2_512" : Return Security.Cryptography.SHA512.HashData(data)
            ' MD2, MD4, SHA2_256 and any unrecognised algorithm name all hash with SHA-256 here.
            ' SQL Server computes MD2 and MD4 with those algorithms and does not map an unknown
            ' name to SHA-256.
            Case Else : Return Security.Cryptography.SHA256.HashData(data)
        End Select
    End Function

    ' ---------------- dates ----------------

    Private Function Part(p As String) As String
        Select Case p.ToLowerInvariant().Trim("'"c)
            Case "year", "yy", "yyyy" : Return "year"
            Case "quarter", "qq", "q" : Return "quarter"
            Case "month", "mm", "m" : Return "month"
            Case "dayofyear", "dy", "y" : Return "dayofyear"
            Case "day", "dd", "d" : Return "day"
            ' ISO_WEEK and its abbreviations are folded into WEEK. DATEPART therefore gives the
            ' Sunday-based week of the year rather than the ISO 8601 week that SQL Server returns
            ' for iso_week.
            Case "week", "wk", "ww", "iso_week", "isowk", "isoww" : Return "week"
            Case "weekday", "dw", "w" : Return "weekday"
            Case "hour", "hh" : Return "hour"
            Case "minute", "mi", "n" : Return "minute"
            Case "second", "ss", "s" : Return "second"
            Case "millisecond", "ms" : Return "millisecond"
            Case "microsecond", "mcs" : Return "microsecond"
            Case "nanosecond", "ns" : Return "nanosecond"
        End Select
        Throw Fail(155, $"'{p}' is not a recognized datepart option.")
    End Function

    Public Function DateAdd(p As String, n As Long, d As Date) As Date
        Select Case Part(p)
            Case "year" : Return d.AddYears(CInt(n))
            Case "quarter" : Return d.AddMonths(CInt(n * 3))
            Case "month" : Return d.AddMonths(CInt(n))
            Case "dayofyear", "day", "weekday" : Return d.AddDays(n)
            Case "week" : Return d.AddDays(n * 7)
            Case "hour" : Return d.AddHours(n)
            Case "minute" : Return d.AddMinutes(n)
            Case "second" : Return d.AddSeconds(n)
            Case "millisecond" : Return d.AddMilliseconds(n)
            Case Else : Return d.AddTicks(n \ 100)
        End Select
    End Function

    Private Function DateDiff(p As String, a As Date, b As Date) As Long
        Select Case Part(p)
            Case "year" : Return b.Year - a.Year
            Case "quarter" : Return (b.Year - a.Year) * 4L + ((b.Month - 1) \ 3) - ((a.Month - 1) \ 3)
            Case "month" : Return (b.Year - a.Year) * 12L + b.Month - a.Month
            Case "dayofyear", "day", "weekday" : Return CLng((b.Date - a.Date).TotalDays)
            Case "week"
                Dim sa = a.Date.AddDays(-CInt(a.DayOfWeek)), sb = b.Date.AddDays(-CInt(b.DayOfWeek))
                Return CLng((sb - sa).TotalDays) \ 7
            Case "hour" : Return CLng(Math.Floor((Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)).TotalHours))
            Case "minute" : Return CLng((Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)).TotalMinutes)
            Case "second" : Return CLng((Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)).TotalSeconds)
            Case "millisecond" : Return CLng((Trunc(b, TimeSpan.TicksPerMillisecond) - Trunc(a, TimeSpan.TicksPerMillisecond)).TotalMilliseconds)
            Case Else : Return CLng((b - a).Ticks / 10)
        End Select
    End Function

    Private Function Trunc(d As Date, unit As Long) As Date
        Return New Date(d.Ticks - d.Ticks Mod unit)
    End Function

    Private Function DatePart(p As String, d As Date) As Long
        Select Case Part(p)
            Case "year" : Return d.Year
            Case "quarter" : Return (d.Month - 1) \ 3 + 1
            Case "month" : Return d.Month
            Case "dayofyear" : Return d.DayOfYear
            Case "day" : Return d.Day
            Case "week"
                Dim jan1 = New Date(d.Year, 1, 1)
                Return (d.DayOfYear + CInt(jan1.DayOfWeek) - 1) \ 7 + 1
            ' Sunday is always 1 here, as with SQL Server's us_english default. SET DATEFIRST,
            ' which shifts this numbering in SQL Server, has no effect.
            Case "weekday" : Return CInt(d.DayOfWeek) + 1
            Case "hour" : Return d.Hour
            Case "minute" : Return d.Minute
            Case "second" : Return d.Second
            Case "millisecond" : Return d.Millisecond
            Case Else : Return 0
        End Select
    End Function

    Private Function DateName(p As String, d As Date) As String
        Select Case Part(p)
            Case "month" : Return d.ToString("MMMM", Values.Inv)
            Case "weekday" : Return d.DayOfWeek.ToString()
            Case Else : Return DatePart(p, d).ToString()
        End Select
    End Function

    Private Function DateTrunc(p As String, d As Date) As Date
        Select Case Part(p)
            Case "year" : Return New Date(d.Year, 1, 1)
            Case "quarter" : Return New Date(d.Year, ((d.Month - 1) \ 3) * 3 + 1, 1)
            Case "month" : Return New Date(d.Year, d.Month, 1)
            Case "day", "dayofyear" : Return d.Date
            Case "hour" : Return Trunc(d, TimeSpan.TicksPerHour)
            Case "minute" : Return Trunc(d, TimeSpan.TicksPerMinute)
            Case "second" : Return Trunc(d, TimeSpan.TicksPerSecond)
            Case Else : Return d
        End Select
    End Function

    ' ---------------- CAST / CONVERT ----------------

    Private ReadOnly Months As String() = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}

    Public Function DateToString(d As Date, style As Integer, isDateOnly As Boolean) As String
        Select Case style
            Case 1 : Return d.ToString("MM/dd/yy", Values.Inv)
            Case 101 : Return d.ToString("MM/dd/yyyy", Values.Inv)
            Case 2 : Return d.ToString("yy.MM.dd", Values.Inv)
            Case 102 : Return d.ToString("yyyy.MM.dd", Values.Inv)
            Case 3 : Return d.ToString("dd/MM/yy", Values.Inv)
            Case 103 : Return d.ToString("dd/MM/yyyy", Values.Inv)
            Case 4 : Return d.ToString("dd.MM.yy", Values.Inv)
            Case 104 : Return d.ToString("dd.MM.yyyy", Values.Inv)
            Case 5 : Return d.ToString("dd-MM-yy", Values.Inv)
            Case 105 : Return d.ToString("dd-MM-yyyy", Values.Inv)
            Case 106 : Return d.ToString("dd ", Values.Inv) & Months(d.Month - 1) & d.ToString(" yyyy", Values.Inv)
            Case 107 : Return Months(d.Month - 1) & d.ToString(" dd, yyyy", Values.Inv)
            Case 8, 108, 24 : Return d.ToString("HH:mm:ss", Values.Inv)
            Case 10 : Return d.ToString("MM-dd-yy", Values.Inv)
            Case 110 : Return d.ToString("MM-dd-yyyy", Values.Inv)
            Case 11 : Return d.ToString("yy/MM/dd", Values.Inv)
            Case 111 : Return d.ToString("yyyy/MM/dd", Values.Inv)
            Case 12 : Return d.ToString("yyMMdd", Values.Inv)
            Case 112 : Return d.ToString("yyyyMMdd", Values.Inv)
            Case 13, 113 : Return d.ToString("dd ", Values.Inv) & Months(d.Month - 1) & d.ToString(" yyyy HH:mm:ss:fff", Values.Inv)
            Case 14, 114 : Return d.ToString("HH:mm:ss:fff", Values.Inv)
            Case 20, 120 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Values.Inv)
            Case 21, 121, 25 : Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Values.Inv)
            Case 23 : Return d.ToString("yyyy-MM-dd", Values.Inv)
            Case 126, 127 : Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff"), Values.Inv)
            Case Else
                If isDateOnly Then Return d.ToString("yyyy-MM-dd", Values.Inv)
                Return Months(d.Month - 1) & " " & d.Day.ToString().PadLeft(2) & " " & d.Year.ToString() & " " & d.ToString("h:mmtt", Values.Inv).PadLeft(7)
        End Select
    End Function

    Private Function ParseDate(v As Object, style As Integer) As Date
        Dim d As Date
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            Dim fmts As String() = Nothing
            Select Case style
                Case 103, 3 : fmts = {"dd/MM/yyyy", "d/M/yyyy", "dd/MM/yyyy HH:mm:ss", "d/M/yyyy H:mm:ss", "dd/MM/yy"}
                Case 101, 1 : fmts = {"MM/dd/yyyy", "M/d/yyyy", "MM/dd/yy"}
                Case 104, 4 : fmts = {"dd.MM.yyyy", "d.M.yyyy"}
                Case 105, 5 : fmts = {"dd-MM-yyyy", "d-M-yyyy"}
                Case 112, 12 : fmts = {"yyyyMMdd", "yyMMdd"}
            End Select
            If fmts IsNot Nothing AndAlso Date.TryParseExact(s, fmts, Values.Inv, DateTimeStyles.None, d) Then Return d
        End If
        If Values.TryDate(v, d) Then Return d
        Throw Fail(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    Public Function Convert_(v As Object, target As String, style As Integer, src As String, tryIt As Boolean) As Object
        If IsNull(v) Then Return Nothing
        Try
            Return ConvertCore(v, SqlType.Parse(target), style, SqlType.Parse(src))
        Catch ex As Exception When tryIt
            Return Nothing
        End Try
    End Function

    Private Function ConvertCore(v As Object, t As SqlType, style As Integer, src As SqlType) As Object
        If t Is Nothing Then Return v
        Dim srcIsDate = src IsNot Nothing AndAlso src.IsDate
        If t.IsInteger Then
            If TypeOf v Is Long Then Return v
            If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
            If TypeOf v Is Byte() Then Return Values.ToLong(v)
            Dim s = Str(v).Trim()
            Dim l As Long
            If Long.TryParse(s, NumberStyles.AllowLeadingSign Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, Values.Inv, l) Then Return l
            If srcIsDate Then Return CLng(Math.Floor((Values.ToDateTime(v) - New Date(1900, 1, 1)).TotalDays + 0.5))
            Throw Fail(245, $"Conversion failed when converting the nvarchar value '{s}' to data type {t.Name}.")
        End If
        If t.Name = "bit" Then
            If TypeOf v Is String Then
                Dim s = CStr(v).Trim()
                If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return 1L
                If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return 0L
                Dim d As Double
                If Not Double.TryParse(s, NumberStyles.Float, Values.Inv, d) Then Throw Fail(245, $"Conversion failed when converting the nvarchar value '{s}' to data type bit.")
                Return If(d <> 0, 1L, 0L)
            End If
            Return If(Values.ToDouble(v) <> 0, 1L, 0L)
        End If
        If t.IsExact Then
            Dim d As Decimal
            If TypeOf v Is String Then
                If Not Decimal.TryParse(CStr(v).Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, Values.Inv, d) Then Throw Fail(8114, "Error converting data type nvarchar to numeric.")
            Else
                d = Values.ToDecimal(v)
            End If
            ' The value is rounded to the target scale but returned as a double, so precision
            ' beyond a double's digits is lost. SQL Server keeps decimal and numeric values exact.
            Return CDbl(Decimal.Round(d, Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero))
        End If
        If t.Name = "float" OrElse t.Name = "real" Then
            If TypeOf v Is String Then
                Dim d As Double
                If Not Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Values.Inv, d) Then Throw Fail(8114, "Error converting data type nvarchar to float.")
                Return d
            End If
            Return Values.ToDouble(v)
        End If
        If t.IsDate Then
            If t.Name = "time" Then Return ParseDate(v, style).ToString("HH:mm:ss.fffffff", Values.Inv)
            Dim d = ParseDate(v, style)
            Return DateText(d, t.Name = "date")
        End If
        If t.IsString Then
            Dim s As String
            If srcIsDate OrElse (src Is Nothing AndAlso style > 0 AndAlso TypeOf v Is String AndAlso IsStoredDate(CStr(v))) Then
                Dim d = Values.ToDateTime(v)
                s = If(style < 0 AndAlso src IsNot Nothing AndAlso (src.Name = "datetime2" OrElse src.Name = "date" OrElse src.Name = "time"),
                       If(src.Name = "date", d.ToString("yyyy-MM-dd", Values.Inv), If(src.Name = "time", d.ToString("HH:mm:ss.fffffff", Values.Inv), d.ToString("yyyy-MM-dd HH:mm:ss.fffffff", Values.Inv))),
                       DateToString(d, style, False))
            ElseIf src IsNot Nothing AndAlso src.IsExact AndAlso Not TypeOf v Is String Then
                Dim sc = If(src.Name.EndsWith("money"), If(style = 1 OrElse style = 2, If(style = 2, 4, 2), 2), src.Scale)
                s = Decimal.Round(Values.ToDecimal(v), sc, MidpointRounding.AwayFromZero).ToString("F" & sc.ToString(), Values.Inv)
                If style = 1 AndAlso src.Name.EndsWith("money") Then s = Values.ToDecimal(v).ToString("#,0.00", Values.Inv)
            ElseIf src IsNot Nothing AndAlso src.Name = "bit" Then
                s = If(Values.ToBool(v), "1", "0")
            ElseIf TypeOf v Is Byte() AndAlso t.Name.StartsWith("n") Then
                s = If(style = 1 OrElse style = 2, If(style = 1, "0x", "") & Convert.ToHexString(CType(v, Byte())), Encoding.Unicode.GetString(CType(v, Byte())))
            ElseIf TypeOf v Is Byte() Then
                s = If(style = 1 OrElse style = 2, If(style = 1, "0x", "") & Convert.ToHexString(CType(v, Byte())), Encoding.UTF8.GetString(CType(v, Byte())))
            Else
                s = Str(v)
            End If
            If t.Length > 0 AndAlso s.Length > t.Length Then
                If TypeOf v Is Long OrElse TypeOf v Is Double Then Return New String("*"c, t.Length)
                s = s.Substring(0, t.Length)
            End If
            Return s
        End If
        If t.Name = "uniqueidentifier" Then
            Dim g As Guid
            If TypeOf v Is Byte() AndAlso CType(v, Byte()).Length = 16 Then Return New Guid(CType(v, Byte())).ToString().ToUpperInvariant()
            If Not Guid.TryParse(Str(v).Trim(), g) Then Throw Fail(8169, "Conversion failed when converting from a character string to uniqueidentifier.")
            Return g.ToString().ToUpperInvariant()
        End If
        If t.IsBinary Then
            If TypeOf v Is Byte() Then Return v
            If TypeOf v Is Long Then
                Dim b = BitConverter.GetBytes(CInt(CLng(v)))
                If src IsNot Nothing AndAlso src.Name = "bigint" Then b = BitConverter.GetBytes(CLng(v))
                Array.Reverse(b) : Return b
            End If
            Dim s = Str(v)
            If style = 1 AndAlso s.StartsWith("0x") Then Return Convert.FromHexString(s.Substring(2))
            If style = 2 Then Return Convert.FromHexString(s)
            Return If(src IsNot Nothing AndAlso (src.Name = "varchar" OrElse src.Name = "char"), Encoding.UTF8.GetBytes(s), Encoding.Unicode.GetBytes(s))
        End If
        Return v
    End Function

    Private ReadOnly StoredDate As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2}(\.\d+)?)?$")
    Private Function IsStoredDate(s As String) As Boolean
        Return StoredDate.IsMatch(s)
    End Function

    ' ---------------- catalogue ----------------

    ''' <summary>Splits 'db.schema.name', '[dbo].[x]', 'tempdb..#t' into (db, name).</summary>
    Private Function SplitName(text As String) As Tuple(Of String, String)
        Dim toks = Tokenize(text).Where(Function(t) t.IsName).Select(Function(t) t.Text).ToList()
        If toks.Count = 0 Then Return Tuple.Create(CStr(Nothing), text)
        Dim parts = text.Split("."c)
        Dim db As String = Nothing
        If parts.Length >= 3 Then db = parts(0).Trim("["c, "]"c)
        Return Tuple.Create(db, toks.Last())
    End Function

    Private Function ObjectIdOf(s As Session, a As Object()) As Object
        If IsNull(a(0)) Then Return Nothing
        Dim sn = SplitName(Str(a(0)))
        Dim name = sn.Item2
        Dim type = If(a.Length > 1 AndAlso Not IsNull(a(1)), Str(a(1)).Trim().ToUpperInvariant(), Nothing)
        If name.StartsWith("#") Then
            Return If(Catalog.GetTable(s.Cn, s.DbPath, name, "temp") IsNot Nothing, CObj(-Catalog.ObjectId(name)), Nothing)
        End If
        If sn.Item1 IsNot Nothing AndAlso Not sn.Item1.Equals(s.Database, StringComparison.OrdinalIgnoreCase) Then
            Dim p = Databases.PathOf(sn.Item1)
            If p Is Nothing Then Return Nothing
            Using cn = Session.OpenSqlite(p)
                Return Find(cn, name, type)
            End Using
        End If
        Return Find(s.Cn, name, type)
    End Function

    Private Function Find(cn As SqliteConnection, name As String, type As String) As Object
        Dim o = Catalog.FindObject(cn, name)
        If o Is Nothing Then Return Nothing
        If type IsNot Nothing Then
            Dim ok = o.Type = type OrElse (type = "FN" AndAlso o.Type = "FN") OrElse (type = "IF" OrElse type = "TF") AndAlso o.Type = "FN"
            If Not ok Then Return Nothing
        End If
        Return Catalog.ObjectId(o.Name)
    End Function

    Private Function ObjectNameOf(s As Session, a As Object()) As Object
        If IsNull(a(0)) Then Return Nothing
        Dim id = Values.ToLong(a(0))
        For Each o In Catalog.Objects(s.Cn)
            If Catalog.ObjectId(o.Name) = id Then Return o.Name
        Next
        Return Nothing
    End Function

    Private Function TableFor(s As Session, text As String) As TableInfo
        Dim sn = SplitName(text)
        If sn.Item2.StartsWith("#") Then Return Catalog.GetTable(s.Cn, s.DbPath, sn.Item2, "temp")
        If sn.Item1 IsNot Nothing AndAlso Not sn.Item1.Equals(s.Database, StringComparison.OrdinalIgnoreCase) Then
            Dim p = Databases.PathOf(sn.Item1)
            If p Is Nothing Then Return Nothing
            Using cn = Session.OpenSqlite(p)
                Return Catalog.GetTable(cn, p, sn.Item2)
            End Using
        End If
        Return Catalog.GetTable(s.Cn, s.DbPath, sn.Item2)
    End Function

    Private Function ColLength(s As Session, a As Object()) As Object
        If IsNull(a(0)) OrElse IsNull(a(1)) Then Return Nothing
        Dim t = TableFor(s, Str(a(0)))
        Dim c = If(t Is Nothing, Nothing, t.Column(Str(a(1))))
        Return If(c Is Nothing, Nothing, CObj(CLng(c.Type.MaxBytes())))
    End Function

    Private Function TableById(s As Session, id As Long) As TableInfo
        For Each name In Catalog.TableNames(s.Cn).Concat(Catalog.Rows(s.Cn, "SELECT name FROM sqlite_master WHERE type='view'").Select(Function(r) CStr(r(0))))
            If Catalog.ObjectId(name) = id Then Return Catalog.GetTable(s.Cn, s.DbPath, name)
        Next
        For Each name In Catalog.TableNames(s.Cn, "temp")
            If -Catalog.ObjectId(name) = id Then Return Catalog.GetTable(s.Cn, s.DbPath, name, "temp")
        Next
        Return Nothing
    End Function

    Private Function ColName(s As Session, a As Object()) As Object
        Dim t = TableById(s, Values.ToLong(a(0)))
        If t Is Nothing Then Return Nothing
        Dim c = t.Columns.FirstOrDefault(Function(x) x.Ordinal = Int(a(1)))
        Return If(c Is Nothing, Nothing, c.Name)
    End Function

    Private Function ColumnProperty(s As Session, a As Object()) As Object
        Dim t = TableById(s, Values.ToLong(a(0)))
        Dim c = If(t Is Nothing, Nothing, t.Column(Str(a(1))))
        If c Is Nothing Then Return Nothing
        Select Case Str(a(2)).ToLowerInvariant()
            Case "isidentity" : Return If(c.IsIdentity, 1L, 0L)
            Case "allowsnull" : Return If(c.Nullable, 1L, 0L)
            Case "precision" : Return CLng(If(c.Type.IsExact, c.Type.Precision, If(c.Type.IsString, c.Type.Length, 10)))
            Case "scale" : Return CLng(c.Type.Scale)
            Case "charmaxlen" : Return CLng(c.Type.Length)
            ' ISCOMPUTED always gives 0, even for a column SQL Server would report as computed.
            Case "iscomputed" : Return 0L
            Case Else : Return 0L
        End Select
    End Function

    Private Function ObjectProperty(s As Session, a As Object()) As Object
        Dim id = Values.ToLong(a(0))
        Dim o = Catalog.Objects(s.Cn).FirstOrDefault(Function(x) Catalog.ObjectId(x.Name) = id)
        If o Is Nothing Then Return Nothing
        Select Case Str(a(1)).ToLowerInvariant()
            Case "isusertable" : Return If(o.Type = "U", 1L, 0L)
            Case "isview" : Return If(o.Type = "V", 1L, 0L)
            Case "isprocedure" : Return If(o.Type = "P", 1L, 0L)
            Case "istrigger" : Return If(o.Type = "TR", 1L, 0L)
            Case "tablehasidentity"
                Dim t = Catalog.GetTable(s.Cn, s.DbPath, o.Name)
                Return If(t IsNot Nothing AndAlso t.Identity IsNot Nothing, 1L, 0L)
            Case "tablehasprimarykey"
                Dim t = Catalog.GetTable(s.Cn, s.DbPath, o.Name)
                Return If(t IsNot Nothing AndAlso (t.IdentityRowid OrElse t.Columns.Any(Function(c) c.IsPk)), 1L, 0L)
            Case "ownerid", "schemaid" : Return 1L
            Case Else : Return 0L
        End Select
    End Function

    Private Function IdentCurrent(s As Session, table As String) As Object
        Dim t = TableFor(s, table)
        If t Is Nothing OrElse t.Identity Is Nothing Then Return Nothing
        If t.IdentityRowid Then
            Dim v = Catalog.Scalar(s.Cn, "SELECT seq FROM sqlite_sequence WHERE name = $1", t.Name)
            Return If(v, CObj(1L))
        End If
        Return If(Catalog.Scalar(s.Cn, $"SELECT max({Quote(t.Identity.Name)}) FROM {Quote(t.Name)}"), CObj(1L))
    End Function

    Public Function ServerProperty(p As String) As Object
        Select Case p.ToLowerInvariant()
            Case "productversion" : Return "16.0.4096.0"
            Case "productmajorversion" : Return "16"
            Case "productminorversion" : Return "0"
            Case "productlevel" : Return "RTM"
            Case "edition" : Return "Developer Edition (64-bit)"
            Case "engineedition" : Return 3L
            Case "editionid" : Return -2117995310L
            Case "machinename", "servername", "computernamephysicalnetbios" : Return ServerName
            Case "instancename" : Return Nothing
            Case "isintegratedsecurityonly", "isclustered", "isfulltextinstalled", "issingleuser", "ishadrenabled", "ispolybaseinstalled", "isxtpsupported" : Return 0L
            ' Apart from the path properties and processid, these properties are fixed values
            ' rather than read from the host. The backup-path case also creates the directory as a
            ' side effect, which SQL Server's SERVERPROPERTY does not do.
            Case "instancedefaultdatapath", "instancedefaultlogpath" : Return DataDir & IO.Path.DirectorySeparatorChar
            Case "instancedefaultbackuppath"
                Dim b = IO.Path.Combine(DataDir, "backup")
                IO.Directory.CreateDirectory(b)
                Return b & IO.Path.DirectorySeparatorChar
            Case "collation" : Return "SQL_Latin1_General_CP1_CI_AS"
            Case "processid" : Return CLng(Environment.ProcessId)
            Case "buildclrversion" : Return "v4.0.30319"
            Case "licensetype" : Return "DISABLED"
        End Select
        Return Nothing
    End Function

    Private Function DatabaseProperty(db As String, p As String) As Object
        If Databases.PathOf(db) Is Nothing Then Return Nothing
        Select Case p.ToLowerInvariant()
            ' The status, recovery model, collation, access and version given here are the same
            ' fixed values for every existing database. They are not read from the database, and
            ' this collation differs from the one SERVERPROPERTY reports.
            Case "status" : Return "ONLINE"
            Case "recovery" : Return "SIMPLE"
            Case "collation" : Return "Arabic_CI_AS"
            Case "useraccess" : Return "MULTI_USER"
            Case "updateability" : Return "READ_WRITE"
            Case "version" : Return 957L
            Case Else : Return 0L
        End Select
    End Function
End Module
