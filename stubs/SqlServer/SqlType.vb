' SQL Server data types as the stand-in keeps them: parsed from T-SQL declarations, stored in the
' SQLite schema as a declared type that keeps both the T-SQL type and the SQLite affinity we want,
' and used to type result columns on the wire.
Imports System.Globalization

Public Class SqlType
    Public Name As String = "int"       ' lower-case T-SQL base name
    Public Length As Integer            ' characters (strings) or bytes (binary); -1 = max
    Public Precision As Integer
    Public Scale As Integer

    Public Sub New()
    End Sub

    Public Sub New(name As String, Optional length As Integer = 0, Optional precision As Integer = 0, Optional scale As Integer = 0)
        Me.Name = name : Me.Length = length : Me.Precision = precision : Me.Scale = scale
    End Sub

    Public Shared ReadOnly Int As New SqlType("int")
    Public Shared ReadOnly BigInt As New SqlType("bigint")
    Public Shared ReadOnly SmallInt As New SqlType("smallint")
    Public Shared ReadOnly Bit As New SqlType("bit")
    Public Shared ReadOnly Float As New SqlType("float")
    Public Shared ReadOnly DateTime As New SqlType("datetime")
    Public Shared ReadOnly DateOnly As New SqlType("date")
    Public Shared ReadOnly NVarCharMax As New SqlType("nvarchar", -1)
    Public Shared ReadOnly VarBinaryMax As New SqlType("varbinary", -1)
    Public Shared ReadOnly Guid As New SqlType("uniqueidentifier")
    Public Shared ReadOnly Money As New SqlType("money", 0, 19, 4)
    Public Shared ReadOnly Identity As New SqlType("numeric", 0, 38, 0)

    Public Shared Function NVarChar(n As Integer) As SqlType
        Return New SqlType("nvarchar", If(n <= 0 OrElse n > 4000, -1, n))
    End Function

    Public Shared Function Dec(p As Integer, s As Integer) As SqlType
        Return New SqlType("decimal", 0, Math.Max(1, Math.Min(38, p)), Math.Max(0, Math.Min(s, 38)))
    End Function

    ''' <summary>Parses "decimal(18,4)", "nvarchar(max)", "INT", and our SQLite declared forms.</summary>
    Public Shared Function Parse(text As String) As SqlType
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Dim t = text.Trim().ToLowerInvariant()
        If t = "integer" Then Return New SqlType("int")
        Dim args As String = Nothing
        Dim p = t.IndexOf("("c)
        If p >= 0 Then
            Dim q = t.LastIndexOf(")"c)
            args = t.Substring(p + 1, If(q > p, q - p - 1, t.Length - p - 1))
            t = t.Substring(0, p).Trim()
        End If
        t = t.Replace("[", "").Replace("]", "").Replace("dbo.", "").Replace("sys.", "").Trim()
        For Each suffix In {"_float", "_text", "_blob"}
            If t.EndsWith(suffix) Then t = t.Substring(0, t.Length - suffix.Length)
        Next
        ' Only the first word of a multi-word type is kept, so "double precision" gives Nothing
        ' and "character varying" gives char here, whereas SQL Server reads them as float and
        ' varchar.
        If t.Contains(" ") Then t = t.Split(" "c)(0)
        Dim r As New SqlType(t)
        Select Case t
            Case "int", "bigint", "smallint", "tinyint", "bit", "float", "real", "datetime", "smalldatetime", "date",
                 "uniqueidentifier", "xml", "ntext", "text", "image", "sql_variant", "timestamp", "rowversion", "sysname"
                If t = "sysname" Then Return New SqlType("nvarchar", 128)
                ' rowversion and timestamp become binary(8) here, so they report binary's type id
                ' and not the separate timestamp type that SQL Server keeps.
                If t = "timestamp" OrElse t = "rowversion" Then Return New SqlType("binary", 8)
                ' real is widened to float here, so a parsed real column reports float's size and
                ' type id, unlike SQL Server, where real stays a distinct 4-byte type.
                If t = "real" Then Return New SqlType("float")
            Case "money", "smallmoney"
                r.Precision = 19 : r.Scale = 4
            Case "decimal", "numeric", "dec"
                r.Name = If(t = "numeric", "numeric", "decimal")
                r.Precision = 18 : r.Scale = 0
                If args IsNot Nothing Then
                    Dim parts = args.Split(","c)
                    Integer.TryParse(parts(0).Trim(), r.Precision)
                    If parts.Length > 1 Then Integer.TryParse(parts(1).Trim(), r.Scale)
                End If
            Case "nvarchar", "varchar", "nchar", "char", "varbinary", "binary", "character", "national"
                If t = "character" Then r.Name = "char"
                If t = "national" Then r.Name = "nvarchar"
                ' A string or binary type with no length gets 30 here even in a column or variable
                ' declaration, where SQL Server defaults to 1 and uses 30 only in CAST and
                ' CONVERT.
                r.Length = 30
                If args IsNot Nothing Then
                    If args.Trim() = "max" OrElse args.Trim() = "-1" Then
                        r.Length = -1
                    Else
                        Integer.TryParse(args.Trim(), r.Length)
                    End If
                End If
            Case "datetime2", "time", "datetimeoffset"
                r.Scale = 7
                If args IsNot Nothing Then Integer.TryParse(args.Trim(), r.Scale)
            Case Else
                Return Nothing
        End Select
        Return r
    End Function

    Public ReadOnly Property IsString As Boolean
        Get
            Return Name = "nvarchar" OrElse Name = "varchar" OrElse Name = "nchar" OrElse Name = "char" OrElse
                   Name = "ntext" OrElse Name = "text" OrElse Name = "xml" OrElse Name = "sysname"
        End Get
    End Property

    Public ReadOnly Property IsInteger As Boolean
        Get
            Return Name = "int" OrElse Name = "bigint" OrElse Name = "smallint" OrElse Name = "tinyint"
        End Get
    End Property

    Public ReadOnly Property IsExact As Boolean
        Get
            Return Name = "decimal" OrElse Name = "numeric" OrElse Name = "money" OrElse Name = "smallmoney"
        End Get
    End Property

    Public ReadOnly Property IsNumeric As Boolean
        Get
            Return IsInteger OrElse IsExact OrElse Name = "float" OrElse Name = "bit"
        End Get
    End Property

    Public ReadOnly Property IsDate As Boolean
        Get
            Return Name = "datetime" OrElse Name = "smalldatetime" OrElse Name = "date" OrElse Name = "datetime2" OrElse Name = "datetimeoffset" OrElse Name = "time"
        End Get
    End Property

    Public ReadOnly Property IsBinary As Boolean
        Get
            Return Name = "varbinary" OrElse Name = "binary" OrElse Name = "image"
        End Get
    End Property

    ''' <summary>SQL Server data type precedence (higher wins in mixed expressions).</summary>
    Public ReadOnly Property Rank As Integer
        Get
            Select Case Name
                Case "datetimeoffset" : Return 30
                Case "datetime2" : Return 29
                Case "datetime" : Return 28
                Case "smalldatetime" : Return 27
                Case "date" : Return 26
                Case "time" : Return 25
                Case "float" : Return 24
                Case "decimal", "numeric" : Return 22
                Case "money" : Return 21
                Case "smallmoney" : Return 20
                Case "bigint" : Return 19
                Case "int" : Return 18
                Case "smallint" : Return 17
                Case "tinyint" : Return 16
                Case "bit" : Return 15
                Case "ntext" : Return 14
                Case "text" : Return 13
                Case "image" : Return 12
                Case "uniqueidentifier" : Return 10
                ' xml ranks with nvarchar near the bottom here, while SQL Server's precedence
                ' places xml above every date and numeric type.
                Case "nvarchar", "xml" : Return 9
                Case "nchar" : Return 8
                Case "varchar" : Return 7
                Case "char" : Return 6
                Case "varbinary" : Return 5
                Case "binary" : Return 4
            End Select
            Return 0
        End Get
    End Property

    Public Shared Function Higher(a As SqlType, b As SqlType) As SqlType
        If a Is Nothing Then Return b
        If b Is Nothing Then Return a
        If a.IsString AndAlso b.IsString Then
            Dim n = If(a.Length = -1 OrElse b.Length = -1, -1, Math.Max(a.Length, b.Length))
            Return New SqlType(If(a.Rank >= b.Rank, a.Name, b.Name), n)
        End If
        If a.IsExact AndAlso b.IsExact AndAlso (a.Name = "decimal" OrElse a.Name = "numeric" OrElse b.Name = "decimal" OrElse b.Name = "numeric") Then
            Dim s = Math.Max(a.Scale, b.Scale)
            Return Dec(Math.Max(a.Precision - a.Scale, b.Precision - b.Scale) + s, s)
        End If
        If (a.IsExact AndAlso b.IsInteger) Then Return If(a.Name.EndsWith("money"), a, Dec(Math.Max(a.Precision, 10 + a.Scale), a.Scale))
        If (b.IsExact AndAlso a.IsInteger) Then Return If(b.Name.EndsWith("money"), b, Dec(Math.Max(b.Precision, 10 + b.Scale), b.Scale))
        Return If(a.Rank >= b.Rank, a, b)
    End Function

    ''' <summary>The declared type written into the SQLite schema: keeps the T-SQL type and picks the affinity.</summary>
    Public Function ToSqliteDecl() As String
        Select Case Name
            Case "int", "bigint", "smallint", "tinyint", "bit" : Return Name
            Case "decimal", "numeric" : Return $"{Name}_float({Precision},{Scale})"
            Case "money", "smallmoney", "float" : Return If(Name = "float", "float", Name & "_float")
            Case "nvarchar", "varchar", "nchar", "char" : Return $"{Name}({Length})"
            Case "ntext", "text" : Return Name
            Case "varbinary", "binary" : Return $"{Name}_blob({Length})"
            Case "image" : Return "image_blob"
            Case "datetime2", "time", "datetimeoffset" : Return $"{Name}_text({Scale})"
            Case Else : Return Name & "_text"
        End Select
    End Function

    ''' <summary>T-SQL spelling, e.g. for INFORMATION_SCHEMA and sp_executesql declarations.</summary>
    Public Overrides Function ToString() As String
        Select Case Name
            Case "decimal", "numeric" : Return $"{Name}({Precision},{Scale})"
            Case "nvarchar", "varchar", "nchar", "char", "varbinary", "binary"
                Return $"{Name}({If(Length = -1, "max", Length.ToString(CultureInfo.InvariantCulture))})"
            Case "datetime2", "time", "datetimeoffset" : Return $"{Name}({Scale})"
            Case Else : Return Name
        End Select
    End Function

    ''' <summary>Byte length as COL_LENGTH / sys.columns.max_length report it.</summary>
    Public Function MaxBytes() As Integer
        Select Case Name
            Case "int" : Return 4
            Case "bigint", "float", "money", "datetime" : Return 8
            Case "smallint" : Return 2
            Case "tinyint", "bit" : Return 1
            Case "decimal", "numeric" : Return If(Precision <= 9, 5, If(Precision <= 19, 9, If(Precision <= 28, 13, 17)))
            Case "smallmoney", "smalldatetime" : Return 4
            Case "date" : Return 3
            ' datetime2, time and datetimeoffset always report their largest size here, whatever
            ' the scale, unlike SQL Server, where a smaller fractional precision takes fewer
            ' bytes.
            Case "datetime2" : Return 8
            Case "time" : Return 5
            Case "datetimeoffset" : Return 10
            Case "uniqueidentifier" : Return 16
            Case "nvarchar", "nchar" : Return If(Length = -1, -1, Length * 2)
            Case "varchar", "char", "varbinary", "binary" : Return Length
            Case "ntext", "text", "image", "xml" : Return -1
        End Select
        Return 16
    End Function

    ''' <summary>system_type_id as sys.types / sys.columns report it.</summary>
    Public Function SystemTypeId() As Integer
        Select Case Name
            Case "image" : Return 34
            Case "text" : Return 35
            Case "uniqueidentifier" : Return 36
            Case "date" : Return 40
            Case "time" : Return 41
            Case "datetime2" : Return 42
            Case "datetimeoffset" : Return 43
            Case "tinyint" : Return 48
            Case "smallint" : Return 52
            Case "int" : Return 56
            Case "smalldatetime" : Return 58
            Case "real" : Return 59
            Case "money" : Return 60
            Case "datetime" : Return 61
            Case "float" : Return 62
            Case "ntext" : Return 99
            Case "bit" : Return 104
            Case "decimal" : Return 106
            Case "numeric" : Return 108
            Case "smallmoney" : Return 122
            Case "bigint" : Return 127
            Case "varbinary" : Return 165
            Case "varchar" : Return 167
            Case "binary" : Return 173
            Case "char" : Return 175
            Case "nvarchar" : Return 231
            Case "nchar" : Return 239
            Case "xml" : Return 241
        End Select
        Return 98
    End Function

    ''' <summary>
    ''' This list leaves out sql_variant, timestamp and sysname, which SQL Server's sys.types does
    ''' list.
    ''' </summary>
    Public Shared ReadOnly AllTypeNames As String() = {"image", "text", "uniqueidentifier", "date", "time", "datetime2", "datetimeoffset", "tinyint", "smallint", "int", "smalldatetime", "real", "money", "datetime", "float", "ntext", "bit", "decimal", "numeric", "smallmoney", "bigint", "varbinary", "varchar", "binary", "char", "nvarchar", "nchar", "xml"}
End Class
