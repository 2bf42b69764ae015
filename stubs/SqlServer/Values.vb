' Value conversions between SQLite storage (Long, Double, String, Byte()) and SQL Server semantics.
Imports System.Globalization

Public Module Values
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly DateFormats As String() = {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy/MM/dd", "yyyy/MM/dd HH:mm:ss", "yyyy-M-d", "yyyy-M-d H:m:s",
        "MM/dd/yyyy", "M/d/yyyy", "MM/dd/yyyy HH:mm:ss", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "HH:mm:ss", "HH:mm:ss.FFFFFFF", "HH:mm"}

    Public Function DateText(d As Date, dateOnly As Boolean) As String
        ' Every date type is stored in this one sortable form, so comparisons between them work.
        Return If(dateOnly, d.Date, d).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
    End Function

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Public Function TryDate(v As Object, ByRef d As Date) As Boolean
        If IsNull(v) Then Return False
        If TypeOf v Is Date Then d = CDate(v) : Return True
        If TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer Then
            d = New Date(1900, 1, 1).AddDays(Convert.ToDouble(v)) : Return True
        End If
        Dim s = Convert.ToString(v, Inv).Trim()
        If Date.TryParseExact(s, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return True
        Return Date.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, d)
    End Function

    Public Function ToDateTime(v As Object) As Date
        Dim d As Date
        If TryDate(v, d) Then Return d
        Throw New TsqlError(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    Public Function ToLong(v As Object) As Long
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If TypeOf v Is Byte() Then
            Dim b = CType(v, Byte()), r = 0L
            For Each x In b : r = (r << 8) Or x : Next
            Return r
        End If
        Dim s = Convert.ToString(v, Inv).Trim()
        Dim l As Long, dbl As Double
        If Long.TryParse(s, NumberStyles.Integer, Inv, l) Then Return l
        ' A string with a fraction, such as '1.5', is accepted here and truncated to 1, whereas
        ' SQL Server raises error 245 when it converts such a string to int.
        If Double.TryParse(s, NumberStyles.Float, Inv, dbl) Then Return CLng(Math.Truncate(dbl))
        Throw New TsqlError(245, $"Conversion failed when converting the nvarchar value '{s}' to data type int.")
    End Function

    Public Function ToDouble(v As Object) As Double
        If TypeOf v Is Double Then Return CDbl(v)
        If TypeOf v Is Long Then Return CLng(v)
        Dim s = Convert.ToString(v, Inv).Trim()
        Dim d As Double
        If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
        Throw New TsqlError(8114, $"Error converting data type nvarchar to numeric.")
    End Function

    Public Function ToDecimal(v As Object) As Decimal
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Double Then
            Dim d = CDbl(v)
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return 0D
            ' A double beyond the range of Decimal becomes Decimal.MaxValue or Decimal.MinValue
            ' here, whereas SQL Server raises an arithmetic overflow error.
            If Math.Abs(d) > 7.9E+27 Then Return If(d > 0, Decimal.MaxValue, Decimal.MinValue)
            Return CDec(d)
        End If
        Dim s = Convert.ToString(v, Inv).Trim()
        Dim r As Decimal
        If Decimal.TryParse(s, NumberStyles.Float, Inv, r) Then Return r
        Throw New TsqlError(8114, "Error converting data type nvarchar to numeric.")
    End Function

    Public Function ToBool(v As Object) As Boolean
        If TypeOf v Is Long Then Return CLng(v) <> 0
        If TypeOf v Is Double Then Return CDbl(v) <> 0
        Dim s = Convert.ToString(v, Inv).Trim()
        If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
        If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
        Return ToDouble(s) <> 0
    End Function

    Public Function ToBytes(v As Object) As Byte()
        If TypeOf v Is Byte() Then Return CType(v, Byte())
        If TypeOf v Is Long Then
            Dim b = BitConverter.GetBytes(CLng(v)) : Array.Reverse(b) : Return b
        End If
        Return Text.Encoding.Unicode.GetBytes(ToText(v))
    End Function

    ''' <summary>Text of a value as SQL Server would convert it to nvarchar.</summary>
    Public Function ToText(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is Long Then Return CLng(v).ToString(Inv)
        If TypeOf v Is Double Then Return FormatDouble(CDbl(v))
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(CType(v, Byte()))
        If TypeOf v Is Decimal Then Return CDec(v).ToString(Inv)
        Return Convert.ToString(v, Inv)
    End Function

    Public Function FormatDouble(d As Double) As String
        If d = Math.Truncate(d) AndAlso Math.Abs(d) < 1.0E+15 Then Return CLng(d).ToString(Inv)
        Return CDec(Math.Round(d, 10)).ToString(Inv)
    End Function

    ''' <summary>Converts a value to the storage form of a declared SQL Server type (for variables, parameters).</summary>
    Public Function Coerce(v As Object, t As SqlType) As Object
        If IsNull(v) OrElse t Is Nothing Then Return If(IsNull(v), Nothing, v)
        If t.IsInteger Then Return ToLong(v)
        If t.Name = "bit" Then Return If(ToBool(v), 1L, 0L)
        If t.IsExact Then
            Dim d = ToDecimal(v)
            ' The rounded decimal is stored as a Double, so digits beyond about 15 significant
            ' places are lost, unlike SQL Server's decimal, which keeps its declared precision.
            Return CDbl(Decimal.Round(d, Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero))
        End If
        If t.Name = "float" Then Return ToDouble(v)
        If t.Name = "date" Then Return DateText(ToDateTime(v), True)
        If t.IsDate Then Return If(TypeOf v Is String AndAlso t.Name = "time", v, DateText(ToDateTime(v), False))
        If t.IsBinary Then Return ToBytes(v)
        If t.IsString Then
            Dim s = ToText(v)
            If t.Length > 0 AndAlso s.Length > t.Length Then s = s.Substring(0, t.Length)
            Return s
        End If
        Return v
    End Function

    ''' <summary>A plain CLR value (from RPC or SQLite) to what SQLite should store.</summary>
    Public Function ForSqlite(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Integer Then Return CLng(CInt(v))
        If TypeOf v Is Decimal Then Return CDbl(CDec(v))
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Date Then Return DateText(CDate(v), False)
        If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
        Return v
    End Function
End Module

''' <summary>An error with the number SQL Server would use; it becomes an ERROR token.</summary>
Public Class TsqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Integer
    Public ReadOnly State As Integer

    Public Sub New(number As Integer, message As String, Optional severity As Integer = 16, Optional state As Integer = 1)
        MyBase.New(message)
        Me.Number = number : Me.Severity = severity : Me.State = state
    End Sub
End Class
