' TDS 7.4 encoding: the token writer for server replies, and the TYPE_INFO / value reader used for
' RPC parameters and BulkLoad rows.
Imports System.IO
Imports System.Text

Public Class ResultColumn
    Public Name As String
    Public Type As SqlType
    Public Sub New(name As String, type As SqlType)
        Me.Name = name : Me.Type = type
    End Sub
End Class

Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream()
    ' SQL_Latin1_General_CP1_CI_AS: the collation sent with every character column.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public ReadOnly Property Length As Long
        Get
            Return ms.Length
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Public Sub B(v As Integer)
        ms.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub Bytes(v As Byte())
        ms.Write(v, 0, v.Length)
    End Sub
    Public Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub BVarChar(s As String)
        s = If(s, "")
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarChar(s As String)
        s = If(s, "")
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim nb = Encoding.Unicode.GetBytes(If(newValue, "")), ob = Encoding.Unicode.GetBytes(If(oldValue, ""))
        B(&HE3) : U16(3 + nb.Length + ob.Length) : B(type)
        B(If(newValue, "").Length) : Bytes(nb) : B(If(oldValue, "").Length) : Bytes(ob)
    End Sub

    Public Sub EnvChangeBin(type As Integer, newValue As Byte(), oldValue As Byte())
        newValue = If(newValue, New Byte() {}) : oldValue = If(oldValue, New Byte() {})
        B(&HE3) : U16(3 + newValue.Length + oldValue.Length) : B(type)
        B(newValue.Length) : Bytes(newValue) : B(oldValue.Length) : Bytes(oldValue)
    End Sub

    Public Sub Message(isError As Boolean, number As Integer, state As Integer, cls As Integer, text As String, server As String, Optional proc As String = "", Optional line As Integer = 1)
        text = If(text, "")
        If text.Length > 4000 Then text = text.Substring(0, 4000)
        Dim len = 4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + proc.Length * 2 + 4
        B(If(isError, &HAA, &HAB)) : U16(len) : I32(number) : B(state) : B(cls)
        UsVarChar(text) : BVarChar(server) : BVarChar(proc) : I32(line)
    End Sub

    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        B(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ReturnStatus(v As Integer)
        B(&H79) : I32(v)
    End Sub

    Public Sub TypeInfo(t As SqlType)
        Select Case t.Name
            Case "tinyint" : B(&H26) : B(1)
            Case "smallint" : B(&H26) : B(2)
            Case "int" : B(&H26) : B(4)
            Case "bigint" : B(&H26) : B(8)
            Case "bit" : B(&H68) : B(1)
            ' Real columns are described with an 8-byte length here, and Value writes them as
            ' doubles, whereas SQL Server describes a real column with a 4-byte length.
            Case "float", "real" : B(&H6D) : B(8)
            ' Smallmoney is described with an 8-byte length like money here, while SQL Server
            ' gives smallmoney columns a 4-byte length.
            Case "money", "smallmoney" : B(&H6E) : B(8)
            ' Every decimal is declared with a 17-byte maximum length, and Value always writes 17
            ' bytes, whatever the precision; SQL Server sizes decimal columns and values by their
            ' precision.
            Case "decimal", "numeric" : B(&H6C) : B(17) : B(Math.Max(1, Math.Min(38, t.Precision))) : B(t.Scale)
            ' Smalldatetime is described and written as the 8-byte datetime form here, while SQL
            ' Server uses a 4-byte length for smalldatetime.
            Case "datetime", "smalldatetime" : B(&H6F) : B(8)
            Case "date" : B(&H28)
            ' Time and datetime2 columns are always described with scale 7 here, ignoring the
            ' column's own scale; SQL Server sends the declared scale.
            Case "time" : B(&H29) : B(7)
            Case "datetime2" : B(&H2A) : B(7)
            Case "uniqueidentifier" : B(&H24) : B(16)
            ' Binary and image columns are described exactly like varbinary here, while SQL Server
            ' uses a distinct type for each of them.
            Case "varbinary", "binary", "image"
                B(&HA5) : U16(If(t.Length <= 0 OrElse t.Length > 8000 OrElse t.Name = "image", &HFFFF, t.Length))
            Case "nchar"
                B(&HEF) : U16(If(t.Length <= 0 OrElse t.Length > 4000, 8000, t.Length * 2)) : Bytes(Collation)
            ' Char, varchar, text, ntext and xml columns fall here and are all described as
            ' Unicode variable-length text with the fixed collation; SQL Server sends single-byte
            ' char/varchar and its own text, ntext and xml types.
            Case Else
                Dim n = If(t.IsString AndAlso t.Name <> "ntext" AndAlso t.Name <> "text" AndAlso t.Name <> "xml", t.Length, -1)
                B(&HE7) : U16(If(n <= 0 OrElse n > 4000, &HFFFF, n * 2)) : Bytes(Collation)
        End Select
    End Sub

    Public Shared Function IsPlp(t As SqlType) As Boolean
        If t.IsBinary Then Return t.Length <= 0 OrElse t.Length > 8000 OrElse t.Name = "image"
        If t.Name = "nchar" Then Return False
        If t.IsString OrElse Not (t.IsNumeric OrElse t.IsDate OrElse t.Name = "uniqueidentifier") Then
            Return t.Length <= 0 OrElse t.Length > 4000 OrElse t.Name = "ntext" OrElse t.Name = "text" OrElse t.Name = "xml"
        End If
        Return False
    End Function

    Public Sub ColMetadata(cols As IList(Of ResultColumn))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0) : U16(&H9) ' nullable, updatable unknown
            TypeInfo(c.Type)
            BVarChar(c.Name)
        Next
    End Sub

    Public Sub Row(cols As IList(Of ResultColumn), values As Object())
        B(&HD1)
        For i = 0 To cols.Count - 1
            Value(cols(i).Type, values(i))
        Next
    End Sub

    ''' <summary>Writes one value in the encoding of its column type (SQLite values are converted here).</summary>
    Public Sub Value(t As SqlType, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case t.Name
            Case "tinyint", "smallint", "int", "bigint"
                Dim size = If(t.Name = "tinyint", 1, If(t.Name = "smallint", 2, If(t.Name = "int", 4, 8)))
                If isNull Then B(0) : Return
                Dim l = Values.ToLong(v)
                B(size)
                Select Case size
                    Case 1 : B(CInt(l And &HFF))
                    Case 2 : U16(CInt(l And &HFFFF))
                    Case 4 : I32(CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, l))))
                    Case Else : I64(l)
                End Select
            Case "bit"
                If isNull Then B(0) : Return
                B(1) : B(If(Values.ToBool(v), 1, 0))
            Case "float", "real"
                If isNull Then B(0) : Return
                B(8) : Bytes(BitConverter.GetBytes(Values.ToDouble(v)))
            Case "money", "smallmoney"
                If isNull Then B(0) : Return
                Dim m = CLng(Decimal.Round(Values.ToDecimal(v) * 10000D))
                B(8) : I32(CInt(m >> 32)) : I32(CInt(m And &HFFFFFFFFL))
            Case "decimal", "numeric"
                If isNull Then B(0) : Return
                Dim d = Values.ToDecimal(v)
                Dim scaled As Decimal
                Try
                    scaled = Decimal.Round(Decimal.Round(d, Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero) * Pow10(t.Scale))
                Catch ex As OverflowException
                    scaled = 0
                End Try
                B(17) : B(If(scaled < 0, 0, 1))
                Dim mag = Decimal.GetBits(Math.Abs(scaled))
                I32(mag(0)) : I32(mag(1)) : I32(mag(2)) : I32(0)
            Case "datetime", "smalldatetime"
                If isNull Then B(0) : Return
                Dim dt = Values.ToDateTime(v)
                Dim days = CInt((dt.Date - New Date(1900, 1, 1)).TotalDays)
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)))
                B(8) : I32(days) : I32(CInt(Math.Min(ticks, 25919999)))
            Case "date"
                If isNull Then B(0) : Return
                Dim days = CInt((Values.ToDateTime(v).Date - Date.MinValue).TotalDays)
                B(3) : B(days) : B(days >> 8) : B(days >> 16)
            Case "time"
                If isNull Then B(0) : Return
                Dim tk = Values.ToDateTime(v).TimeOfDay.Ticks
                B(5) : Bytes(BitConverter.GetBytes(tk).Take(5).ToArray())
            Case "datetime2"
                If isNull Then B(0) : Return
                Dim dt = Values.ToDateTime(v)
                Dim days = CInt((dt.Date - Date.MinValue).TotalDays)
                B(8) : Bytes(BitConverter.GetBytes(dt.TimeOfDay.Ticks).Take(5).ToArray()) : B(days) : B(days >> 8) : B(days >> 16)
            Case "uniqueidentifier"
                If isNull Then B(0) : Return
                Dim g As Guid
                If TypeOf v Is Byte() AndAlso CType(v, Byte()).Length = 16 Then
                    g = New Guid(CType(v, Byte()))
                ElseIf Not Guid.TryParse(Convert.ToString(v).Trim(), g) Then
                    g = Guid.Empty
                End If
                B(16) : Bytes(g.ToByteArray())
            Case "varbinary", "binary", "image"
                Dim data As Byte() = If(isNull, Nothing, Values.ToBytes(v))
                If IsPlp(t) Then
                    Plp(data)
                ElseIf data Is Nothing Then
                    U16(&HFFFF)
                Else
                    U16(data.Length) : Bytes(data)
                End If
            Case Else
                Dim data As Byte() = If(isNull, Nothing, Encoding.Unicode.GetBytes(Values.ToText(v)))
                If IsPlp(t) Then
                    Plp(data)
                ElseIf data Is Nothing Then
                    U16(&HFFFF)
                Else
                    Dim maxBytes = If(t.Length <= 0, 8000, t.Length * 2)
                    If data.Length > maxBytes Then data = data.Take(maxBytes).ToArray()
                    U16(data.Length) : Bytes(data)
                End If
        End Select
    End Sub

    Private Sub Plp(data As Byte())
        If data Is Nothing Then I64(-1) : Return
        I64(data.Length)
        If data.Length > 0 Then I32(data.Length) : Bytes(data)
        I32(0)
    End Sub

    Private Shared Function Pow10(n As Integer) As Decimal
        Dim r = 1D
        For i = 1 To n : r *= 10D : Next
        Return r
    End Function
End Class

''' <summary>Reads TYPE_INFO and values from a client payload (RPC parameters, BulkLoad).</summary>
Public Class TdsReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional pos As Integer = 0)
        Me.Data = data : Me.Pos = pos
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function B() As Integer
        Pos += 1 : Return Data(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(Data, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(Data, Pos - 8)
    End Function
    Public Function Take(n As Integer) As Byte()
        Dim r = New Byte(n - 1) {}
        Array.Copy(Data, Pos, r, 0, n) : Pos += n : Return r
    End Function
    Public Function BVarChar() As String
        Dim n = B() : Return Encoding.Unicode.GetString(Take(n * 2))
    End Function
    Public Function UsVarChar() As String
        Dim n = U16() : Return Encoding.Unicode.GetString(Take(n * 2))
    End Function

    Public Sub SkipAllHeaders()
        Dim total = BitConverter.ToInt32(Data, Pos)
        Pos += total
    End Sub

    ''' <summary>The transaction descriptor carried in ALL_HEADERS (0 when none).</summary>
    Public Shared Function HeaderTransaction(data As Byte()) As Long
        If data.Length < 22 Then Return 0
        Dim total = BitConverter.ToInt32(data, 0)
        Dim p = 4
        While p + 6 <= total
            Dim len = BitConverter.ToInt32(data, p), typ = BitConverter.ToUInt16(data, p + 4)
            If typ = 2 AndAlso len >= 14 Then Return BitConverter.ToInt64(data, p + 6)
            If len <= 0 Then Exit While
            p += len
        End While
        Return 0
    End Function

    ''' <summary>Wire type as read from TYPE_INFO: the code plus what is needed to read values.</summary>
    Public Class WireType
        Public Code As Integer
        Public Size As Integer
        Public Precision As Integer
        Public Scale As Integer
        Public Collation As Byte()
        Public Function ToSqlType() As SqlType
            Select Case Code
                Case &H26, &H38, &H30, &H34, &H7F
                    Dim sz = If(Code = &H26, Size, If(Code = &H38, 4, If(Code = &H30, 1, If(Code = &H34, 2, 8))))
                    Return New SqlType(If(sz = 1, "tinyint", If(sz = 2, "smallint", If(sz = 4, "int", "bigint"))))
                Case &H68, &H32 : Return New SqlType("bit")
                Case &H6D, &H3E, &H3B : Return New SqlType("float")
                Case &H6C, &H6A, &H3F, &H37 : Return SqlType.Dec(Precision, Scale)
                Case &H6E, &H3C, &H7A : Return New SqlType("money", 0, 19, 4)
                Case &H6F, &H3D, &H3A : Return New SqlType("datetime")
                Case &H28 : Return New SqlType("date")
                Case &H29 : Return New SqlType("time", 0, 0, Scale)
                Case &H2A, &H2B : Return New SqlType("datetime2", 0, 0, Scale)
                Case &H24 : Return New SqlType("uniqueidentifier")
                Case &HE7, &HEF : Return New SqlType(If(Code = &HE7, "nvarchar", "nchar"), If(Size = &HFFFF, -1, Size \ 2))
                Case &HA7, &HAF, &H27, &H2F : Return New SqlType(If(Code = &HAF OrElse Code = &H2F, "char", "varchar"), If(Size = &HFFFF, -1, Size))
                Case &H63 : Return New SqlType("ntext", -1)
                Case &H23 : Return New SqlType("text", -1)
                Case &H22 : Return New SqlType("image", -1)
                Case &HF1 : Return New SqlType("xml", -1)
                Case Else : Return New SqlType("varbinary", If(Size = &HFFFF, -1, Size))
            End Select
        End Function
    End Class

    Public Function ReadTypeInfo(Optional forColumn As Boolean = False) As WireType
        Dim w As New WireType With {.Code = B()}
        Select Case w.Code
            Case &H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F, &H1F
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : w.Size = B()
            Case &H6C, &H6A, &H37, &H3F : w.Size = B() : w.Precision = B() : w.Scale = B()
            Case &H28
            Case &H29, &H2A, &H2B : w.Scale = B()
            Case &HE7, &HEF, &HA7, &HAF : w.Size = U16() : w.Collation = Take(5)
            Case &HA5, &HAD : w.Size = U16()
            Case &H27, &H2F, &H25, &H2D : w.Size = B()
            Case &H23, &H63
                w.Size = I32() : w.Collation = Take(5)
                If forColumn Then SkipTableName()
            Case &H22
                w.Size = I32()
                If forColumn Then SkipTableName()
            Case &HF1
                Dim schemaPresent = B()
                If schemaPresent <> 0 Then BVarChar() : BVarChar() : UsVarChar()
                w.Size = &HFFFF
            Case &HF0
                Throw New NotSupportedException("CLR UDT parameters are not supported")
            Case Else
                Throw New NotSupportedException("TDS type 0x" & w.Code.ToString("X2"))
        End Select
        Return w
    End Function

    Private Sub SkipTableName()
        Dim parts = B()
        For i = 1 To parts : UsVarChar() : Next
    End Sub

    ''' <summary>Reads one value; returns Nothing for NULL and SQLite-friendly CLR values otherwise.</summary>
    Public Function ReadValue(w As WireType, Optional inRow As Boolean = False) As Object
        Select Case w.Code
            Case &H30 : Return CLng(B())
            Case &H34 : Return CLng(BitConverter.ToInt16(Take(2), 0))
            Case &H38 : Return CLng(I32())
            Case &H7F : Return I64()
            Case &H32 : Return CLng(B())
            Case &H3E : Return BitConverter.ToDouble(Take(8), 0)
            Case &H3B : Return CDbl(BitConverter.ToSingle(Take(4), 0))
            Case &H3C : Return ReadMoney(8)
            Case &H7A : Return ReadMoney(4)
            Case &H3D : Return ReadDateTime(8)
            Case &H3A : Return ReadDateTime(4)
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6C, &H6A, &H37, &H3F, &H28, &H29, &H2A, &H2B
                Dim len = B()
                If len = 0 Then Return Nothing
                Select Case w.Code
                    Case &H26
                        Dim d = Take(len)
                        Select Case len
                            Case 1 : Return CLng(d(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(d, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(d, 0))
                            Case Else : Return BitConverter.ToInt64(d, 0)
                        End Select
                    Case &H68 : Return CLng(Take(len)(0))
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(Take(4), 0)), BitConverter.ToDouble(Take(8), 0))
                    Case &H6E : Return ReadMoney(len)
                    Case &H6F : Return ReadDateTime(len)
                    Case &H24 : Return New Guid(Take(16)).ToString().ToUpperInvariant()
                    Case &H28
                        Dim d = Take(3)
                        Return Values.DateText(Date.MinValue.AddDays(CInt(d(0)) Or (CInt(d(1)) << 8) Or (CInt(d(2)) << 16)), True)
                    Case &H29
                        Dim d = Take(len)
                        Dim tk = 0L
                        For i = d.Length - 1 To 0 Step -1 : tk = (tk << 8) Or d(i) : Next
                        Return New TimeSpan(CLng(tk * Math.Pow(10, 7 - w.Scale))).ToString("hh\:mm\:ss\.fffffff")
                    Case &H2A, &H2B
                        Dim d = Take(len)
                        Dim tlen = If(w.Code = &H2B, len - 5, len - 3)
                        Dim tk = 0L
                        For i = tlen - 1 To 0 Step -1 : tk = (tk << 8) Or d(i) : Next
                        Dim days = CInt(d(tlen)) Or (CInt(d(tlen + 1)) << 8) Or (CInt(d(tlen + 2)) << 16)
                        Return Values.DateText(Date.MinValue.AddDays(days).AddTicks(CLng(tk * Math.Pow(10, 7 - w.Scale))), False)
                    Case Else ' numeric / decimal
                        Dim sign = B()
                        Dim mag = Take(len - 1)
                        Dim big = New Numerics.BigInteger(mag.Concat(New Byte() {0}).ToArray())
                        Dim d = CDec(big) / CDec(Math.Pow(10, w.Scale))
                        Dim v = If(sign = 1, d, -d)
                        If w.Scale = 0 AndAlso Math.Abs(v) < 9.0E+18 Then Return CLng(v)
                        Return CDbl(v)
                End Select
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD, &HF1
                Dim raw As Byte()
                If w.Size = &HFFFF Then
                    raw = ReadPlp()
                Else
                    Dim len = U16()
                    If len = &HFFFF Then Return Nothing
                    raw = Take(len)
                End If
                If raw Is Nothing Then Return Nothing
                Select Case w.Code
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(raw)
                    Case &HF1
                        Dim s = Encoding.Unicode.GetString(raw)
                        Return s.TrimStart(ChrW(&HFEFF))
                    Case &HA7, &HAF : Return DecodeAnsi(raw, w.Collation)
                    Case Else : Return raw
                End Select
            Case &H27, &H2F, &H25, &H2D
                Dim len = B()
                If len = 0 AndAlso w.Code <> &H27 Then Return Nothing
                Dim raw = Take(len)
                Return If(w.Code = &H25 OrElse w.Code = &H2D, CType(raw, Object), Encoding.Latin1.GetString(raw))
            Case &H22, &H23, &H63
                If inRow Then
                    Dim ptrLen = B()
                    If ptrLen = 0 Then Return Nothing
                    Take(ptrLen) : Take(8)
                End If
                Dim len = I32()
                If len = -1 Then Return Nothing
                Dim raw = Take(len)
                If w.Code = &H22 Then Return raw
                If w.Code = &H63 Then Return Encoding.Unicode.GetString(raw)
                Return DecodeAnsi(raw, w.Collation)
        End Select
        Throw New NotSupportedException("TDS value type 0x" & w.Code.ToString("X2"))
    End Function

    Private Function ReadPlp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim chunk = I32()
            If chunk = 0 Then Exit Do
            ms.Write(Data, Pos, chunk) : Pos += chunk
        Loop
        Return ms.ToArray()
    End Function

    Private Function ReadMoney(len As Integer) As Object
        Dim v As Long
        If len = 4 Then
            v = I32()
        Else
            Dim hi = I32(), lo = CUInt(I32() And &HFFFFFFFFL)
            v = (CLng(hi) << 32) Or lo
        End If
        Return CDbl(v / 10000D)
    End Function

    Private Function ReadDateTime(len As Integer) As Object
        If len = 4 Then
            Dim days = U16(), mins = U16()
            Return Values.DateText(New Date(1900, 1, 1).AddDays(days).AddMinutes(mins), False)
        End If
        Dim d = I32(), t = CUInt(I32() And &HFFFFFFFFL)
        Return Values.DateText(New Date(1900, 1, 1).AddDays(d).AddTicks(CLng(Math.Round(t * (TimeSpan.TicksPerSecond / 300.0)))), False)
    End Function

    Private Shared Function DecodeAnsi(raw As Byte(), collation As Byte()) As String
        Try
            If collation IsNot Nothing AndAlso collation.Length >= 2 AndAlso (CInt(collation(0)) Or ((CInt(collation(1)) And &HF) << 8)) = &H401 Then
                Return Encoding.GetEncoding(1256).GetString(raw)
            End If
        Catch
        End Try
        Return Encoding.Latin1.GetString(raw)
    End Function
End Class
