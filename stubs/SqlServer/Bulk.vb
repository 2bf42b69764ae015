' SqlBulkCopy: "insert bulk t (cols) with (...)" names the target, then a BulkLoad message carries
' COLMETADATA + ROW tokens, which are inserted here.
Public Class BulkTarget
    Public Table As String
    Public Schema As String
    Public KeepIdentity As Boolean
    Public KeepNulls As Boolean
End Class

Public Module Bulk
    Public Sub Prepare(s As Session, toks As List(Of Token))
        Dim parts = Ddl.NameParts(toks, 2)
        ' Only the last part of the name is kept, so any database or schema prefix is ignored, and
        ' the schema depends only on whether the name starts with # (temp) or not (main).
        Dim table = parts.Last().Text
        Dim withIdx = Interpreter.FindTop(toks, 2, Function(x) x.IsWord("WITH"))
        ' Only KEEP_IDENTITY and KEEP_NULLS are read from the WITH list, so options such as
        ' FIRE_TRIGGERS or CHECK_CONSTRAINTS, which SQL Server honours, have no effect here.
        Dim opts = If(withIdx > 0, String.Join(" ", toks.Skip(withIdx).Select(Function(x) x.Text.ToUpperInvariant())), "")
        s.BulkTarget = New BulkTarget With {.Table = table, .Schema = If(table.StartsWith("#"), "temp", "main"),
                                            .KeepIdentity = opts.Contains("KEEP_IDENTITY"), .KeepNulls = opts.Contains("KEEP_NULLS")}
        s.EmitCount(0, &HC3)
    End Sub

    Public Sub Load(s As Session, payload As Byte())
        Dim r As New TdsReader(payload)
        Dim target = s.BulkTarget
        Try
            If target Is Nothing Then Throw New TsqlError(4819, "Cannot bulk load. The bulk data stream was incorrectly specified as sorted or the data violates a uniqueness constraint.")
            Dim ti = Catalog.GetTable(s.Cn, s.DbPath, target.Table, target.Schema)
            If ti Is Nothing Then Throw New TsqlError(208, $"Invalid object name '{target.Table}'.")
            Dim wires As New List(Of TdsReader.WireType)
            Dim names As New List(Of String)
            Dim rows As New List(Of Object())
            While Not r.AtEnd
                Dim tok = r.B()
                If tok = &H81 Then
                    Dim n = r.U16()
                    For k = 1 To n
                        r.I32() : r.U16()
                        wires.Add(r.ReadTypeInfo(True))
                        names.Add(r.BVarChar())
                    Next
                ElseIf tok = &HD1 Then
                    Dim row = New Object(wires.Count - 1) {}
                    For k = 0 To wires.Count - 1
                        row(k) = r.ReadValue(wires(k), True)
                    Next
                    rows.Add(row)
                Else
                    Exit While
                End If
            End While
            Dim keep As New List(Of Integer)
            For k = 0 To names.Count - 1
                Dim c = ti.Column(names(k))
                If c Is Nothing Then Continue For
                If c.IsIdentity AndAlso Not target.KeepIdentity Then Continue For
                keep.Add(k)
            Next
            Dim cols = keep.Select(Function(k) ti.Column(names(k)).Name).ToList()
            Dim data = rows.Select(Function(row) keep.Select(Function(k)
                                                                 Dim v = row(k)
                                                                 If v Is Nothing AndAlso Not target.KeepNulls Then
                                                                     Dim c = ti.Column(names(k))
                                                                     If c.DefaultSql IsNot Nothing OrElse Not c.Nullable Then Return CObj(Nothing)
                                                                 End If
                                                                 Return v
                                                             End Function).ToArray()).ToList()
            Dim own = s.TranCount = 0
            If own Then s.Exec("BEGIN")
            Try
                s.Interp.InsertRows(ti.Name, target.Schema, cols, data)
                If own Then s.Exec("COMMIT")
            Catch
                If own Then s.Exec("ROLLBACK")
                Throw
            End Try
            s.Out.Done(&HFD, &H10, 0, rows.Count)
        Catch ex As TsqlError
            s.WriteError(ex)
            s.Out.Done(&HFD, 2, 0, 0)
        Finally
            s.BulkTarget = Nothing
        End Try
    End Sub
End Module
