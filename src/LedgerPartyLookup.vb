''' <summary>
''' Builds party ledger statements for customers and suppliers, and drives a lookup that lets the
''' user pick a party by name or by code. The module returns SQL fragments that filter the customer
''' ledger and supply opening balances that are missing from it. It also adds statement rows for
''' openings held only on the party card, splits statement rows at a period start into
''' brought-forward rows plus later movements with running balances, and rewrites migrated opening
''' entries inside the caller's transaction. LedgerPartyLookup keeps a ComboBox of names and an
''' optional code TextBox in step: typing a name refilters a capped list after a short timer delay,
''' typing a code selects its row, and leaving the combo or pressing Enter commits the typed text. A
''' shared busy flag stops the handlers from reacting to changes they make themselves, and
''' SelectionChanged reports the row chosen or Nothing.
''' </summary>
Public Module PartyLedgerBalanceHelper
    ''' <summary>
    ''' The SQL below compares this text against trimmed Label values, and it is written as
    ''' MovementType or Label on every opening row produced here.
    ''' </summary>
    Public Const OpeningLedgerLabel As String = "الرصيد الافتتاحي"
    Public Const BroughtForwardLedgerLabel As String = "رصيد أول الفترة"

    ''' <summary>
    ''' Returns a WHERE fragment that needs the aliases c for the customer and lb for the LedgerBook
    ''' row. It keeps only rows joined to a customer and drops labels in a fixed list or starting
    ''' with a fixed prefix. It also drops any row that has an exact twin in SupplierLedgerBook,
    ''' meaning the same trimmed party, ledger number, label, name, debit and credit, with nulls
    ''' read as empty or zero.
    ''' </summary>
    Public Function CustomerLedgerFilterSql() As String
        Return "c.ID IS NOT NULL " &
               "AND LTRIM(RTRIM(ISNULL(lb.Label,N''))) NOT IN (N'فاتورة مشتريات',N'مردودات مشتريات',N'سند دفع') " &
             "AND LTRIM(RTRIM(ISNULL(lb.Label,N''))) NOT LIKE N'مردودات مشتريات من %' " &
               "AND (LTRIM(RTRIM(lb.Label))<>N'الرصيد الافتتاحي' OR LTRIM(RTRIM(lb.Name))=LEFT(LTRIM(RTRIM(c.Name)),50)) " &
               "AND NOT EXISTS (SELECT 1 FROM SupplierLedgerBook sl " &
                   "WHERE LTRIM(RTRIM(sl.PartyID))=LTRIM(RTRIM(lb.PartyID)) " &
                     "AND sl.LedgerNo=lb.LedgerNo AND sl.Label=lb.Label " &
                     "AND ISNULL(sl.Name,N'')=ISNULL(lb.Name,N'') " &
                     "AND ISNULL(sl.Debit,0)=ISNULL(lb.Debit,0) " &
                     "AND ISNULL(sl.Credit,0)=ISNULL(lb.Credit,0)) "
    End Function

    ''' <summary>
    ''' Returns a scalar CASE over alias c that yields the card's opening balance only when no
    ''' LedgerBook opening row matches the customer by trimmed ID and 50-character name. Otherwise
    ''' it yields 0. The sign comes from the type: OpeningBalance -250 with type Credit gives 250,
    ''' while any other type, including null, gives -250.
    ''' </summary>
    Public Function CustomerMissingOpeningSql() As String
        Return "CASE WHEN NOT EXISTS (SELECT 1 FROM dbo.LedgerBook ob " &
               "WHERE LTRIM(RTRIM(ob.PartyID))=LTRIM(RTRIM(c.CustomerID)) " &
               "AND LTRIM(RTRIM(ob.Label))=N'الرصيد الافتتاحي' " &
               "AND LTRIM(RTRIM(ob.Name))=LEFT(LTRIM(RTRIM(c.Name)),50)) " &
               "THEN CASE WHEN LTRIM(RTRIM(c.OpeningBalanceType)) IN (N'دائن',N'Credit') " &
               "THEN ABS(ISNULL(c.OpeningBalance,0)) ELSE -ABS(ISNULL(c.OpeningBalance,0)) END " &
               "ELSE 0 END"
    End Function

    ''' <summary>
    ''' Appends one synthetic statement row per party whose card has a non-zero opening balance but
    ''' whose ledger lacks an opening entry. cn must be open, and the table needs MovementDateValue,
    ''' &lt;type&gt;Code, &lt;type&gt;Name, MovementType, ManualReference, Debit and Credit columns.
    ''' Suppliers are matched on the label alone, while customers also need the 50-character name
    ''' match used by CustomerMissingOpeningSql.
    ''' </summary>
    Public Sub AddMissingStatementOpenings(cn As SqlClient.SqlConnection,
                                          table As DataTable,
                                          supplier As Boolean, code As String)
        Dim type As String = If(supplier, "Supplier", "Customer")
        Dim book As String = If(supplier, "SupplierLedgerBook", "LedgerBook")
        Dim codeField As String = type & "Code"
        Dim sql As String = "SELECT m." & type & "ID AS Code, m.Name, " &
            "m.OpeningBalance, m.OpeningBalanceType FROM dbo." & type & " m " &
            "WHERE (@Code=N'' OR LTRIM(RTRIM(m." & type & "ID))=@Code) " &
            "AND ISNULL(m.OpeningBalance,0)<>0 " &
            "AND NOT EXISTS (SELECT 1 FROM dbo." & book & " lb " &
            "WHERE LTRIM(RTRIM(lb.PartyID))=LTRIM(RTRIM(m." & type & "ID)) " &
            "AND LTRIM(RTRIM(lb.Label))=@Opening" &
            If(supplier, "", " AND LTRIM(RTRIM(lb.Name))=LEFT(LTRIM(RTRIM(m.Name)),50)") & ")"
        Using cmd As New SqlClient.SqlCommand(sql, cn)
            ' code must not be Nothing because Trim would throw. An empty code selects every
            ' party, and any other value selects the one party whose trimmed ID equals it.
            cmd.Parameters.AddWithValue("@Code", code.Trim())
            cmd.Parameters.AddWithValue("@Opening", OpeningLedgerLabel)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Dim row = table.NewRow()
                    InitializeStatementRow(row)
                    ' The 1900-01-01 date places the row before any real movement, so
                    ' PrepareStatementPeriod folds it into the brought-forward amount for any
                    ' later fromDate.
                    row("MovementDateValue") = New DateTime(1900, 1, 1)
                    row(codeField) = Convert.ToString(reader("Code")).Trim()
                    row(type & "Name") = Convert.ToString(reader("Name")).Trim()
                    row("MovementType") = OpeningLedgerLabel
                    row("ManualReference") = "رصيد افتتاحي من بطاقة الحساب — القيد غير موجود"
                    ' The amount is stored unsigned, and the column it lands in carries the sign.
                    Dim amount = Math.Abs(Convert.ToDecimal(reader("OpeningBalance")))
                    Dim balanceType = Convert.ToString(reader("OpeningBalanceType")).Trim()
                    ' Only the literal compared here, or "Debit" in any letter case, posts to
                    ' Debit. Every other type, empty included, posts to Credit.
                    Dim debit = balanceType = "مدين" OrElse
                        String.Equals(balanceType, "Debit", StringComparison.OrdinalIgnoreCase)
                    row(If(debit, "Debit", "Credit")) = amount
                    table.Rows.Add(row)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Fills String columns with "" and Decimal columns with 0. This keeps later Convert.ToDecimal
    ''' calls on Debit and Credit from meeting DBNull, while columns of other types keep their
    ''' defaults.
    ''' </summary>
    Private Sub InitializeStatementRow(row As DataRow)
        For Each column As DataColumn In row.Table.Columns
            If column.DataType Is GetType(String) Then
                row(column) = ""
            End If
            If column.DataType Is GetType(Decimal) Then
                row(column) = 0D
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a table with the source schema: brought-forward rows first, then movements dated on
    ''' or after fromDate in date order, with RunningBalance recomputed per party. Debit and Credit
    ''' must be non-null in every source row, because Convert.ToDecimal throws on DBNull.
    ''' </summary>
    Public Function PrepareStatementPeriod(source As DataTable,
                                          fromDate As DateTime,
                                          supplier As Boolean) As DataTable
        Dim result = source.Clone()
        Dim codeField = If(supplier, "SupplierCode", "CustomerCode")
        Dim nameField = If(supplier, "SupplierName", "CustomerName")
        Dim broughtForward As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        For Each sourceRow As DataRow In source.Rows
            ' Only the date part of fromDate counts, so a movement at any time on fromDate belongs
            ' to the period.
            If Convert.ToDateTime(sourceRow("MovementDateValue")) >= fromDate.Date Then
                Continue For
            End If
            ' Keys are trimmed and compared case-insensitively, so " c1" and "C1" add to one
            ' total.
            Dim key = Convert.ToString(sourceRow(codeField)).Trim()
            If Not broughtForward.ContainsKey(key) Then broughtForward(key) = 0D
            broughtForward(key) += Convert.ToDecimal(sourceRow("Debit")) -
                                 Convert.ToDecimal(sourceRow("Credit"))
            ' When rows for one code carry different names, the last one seen wins.
            names(key) = Convert.ToString(sourceRow(nameField))
        Next

        ' When a period starts after a party's opening entry, its historical
        ' balance is preserved as a brought-forward row instead of disappearing.
        For Each item In broughtForward
            If item.Value = 0D Then Continue For
            Dim carry = result.NewRow()
            InitializeStatementRow(carry)
            carry("MovementDateValue") = fromDate.Date
            carry(codeField) = item.Key
            carry(nameField) = names(item.Key)
            carry("MovementType") = BroughtForwardLedgerLabel
            ' The net amount is split by sign: +300 gives Debit 300 and Credit 0, while -120 gives
            ' Debit 0 and Credit 120.
            carry("Debit") = Math.Max(item.Value, 0D)
            carry("Credit") = Math.Max(-item.Value, 0D)
            result.Rows.Add(carry)
        Next

        ' Sorting applies only to this pass, so every in-period row lands after all
        ' brought-forward rows.
        Dim view As New DataView(source) With {.Sort = "MovementDateValue ASC"}
        For Each row As DataRowView In view
            If Convert.ToDateTime(row("MovementDateValue")) >= fromDate.Date Then
                result.ImportRow(row.Row)
            End If
        Next

        ' The dictionary is reused here as a per-party running total over the result rows, in
        ' their current order.
        broughtForward.Clear()
        For Each row As DataRow In result.Rows
            Dim key = Convert.ToString(row(codeField)).Trim()
            If Not broughtForward.ContainsKey(key) Then broughtForward(key) = 0D
            Dim amount = Convert.ToDecimal(row("Debit")) - Convert.ToDecimal(row("Credit"))
            ' Supplier balances are negated so that credits raise them. A supplier brought forward
            ' with credit 120, then a debit of 50, gives running balances 120 and 70. A customer
            ' with debit 300, then a credit of 100, gives 300 and 200.
            broughtForward(key) += If(supplier, -amount, amount)
            row("RunningBalance") = broughtForward(key)
        Next
        Return result
    End Function

    Public Sub SyncMigratedOpeningBalances(cn As SqlClient.SqlConnection,
                                          tr As SqlClient.SqlTransaction,
                                          supplier As Boolean)
        Dim type As String = If(supplier, "Supplier", "Customer")
        Dim book As String = If(supplier, "SupplierLedgerBook", "LedgerBook")
        Dim staging As String = "#Migration" & type & "Stage"
        ' An existing row matches when it has the opening label and either the staged name or this
        ' migration's reference. Because the inserted rows carry @Reference, a rerun replaces them
        ' instead of adding duplicates.
        Dim where As String = "LTRIM(RTRIM(lb.Label))=@Opening AND " &
                                         "(LTRIM(RTRIM(lb.Name))=LEFT(LTRIM(RTRIM(s." & type & "Name)),50) " &
                                         "OR lb.Manual_Inv=@Reference)"
        Dim sql As String = "DECLARE @OldOpenings TABLE (PartyID NVARCHAR(50), PostingDate DATETIME); " &
            "INSERT @OldOpenings SELECT LTRIM(RTRIM(lb.PartyID)),MIN(lb.[Date]) " &
            "FROM dbo." & book & " lb INNER JOIN " & staging & " s " &
            "ON LTRIM(RTRIM(lb.PartyID))=LTRIM(RTRIM(s." & type & "ID)) " &
            "WHERE " & where & " GROUP BY LTRIM(RTRIM(lb.PartyID)); " &
            "DELETE lb FROM dbo." & book & " lb INNER JOIN " & staging & " s " &
            "ON LTRIM(RTRIM(lb.PartyID))=LTRIM(RTRIM(s." & type & "ID)) WHERE " & where & "; " &
            "INSERT dbo." & book & "([Date],Name,LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv) " &
            "SELECT COALESCE((SELECT MIN(o.PostingDate) FROM @OldOpenings o " &
            "WHERE o.PartyID=LTRIM(RTRIM(s." & type & "ID))),@Date),LEFT(s." & type & "Name,50),LEFT(s." & type & "ID,50),@Opening," &
            "CASE WHEN s.OpeningBalanceType IN(N'مدين',N'Debit') THEN ABS(s.OpeningBalance) ELSE 0 END," &
            "CASE WHEN s.OpeningBalanceType IN(N'دائن',N'Credit') THEN ABS(s.OpeningBalance) ELSE 0 END," &
            "LEFT(s." & type & "ID,50),@Reference " &
            "FROM " & staging & " s WHERE ISNULL(s.OpeningBalance,0)<>0;"
        Using cmd As New SqlClient.SqlCommand(sql, cn, tr)
            cmd.Parameters.AddWithValue("@Opening", OpeningLedgerLabel)
            cmd.Parameters.AddWithValue("@Reference", "رصيد افتتاحي محول — " & type)
            cmd.Parameters.AddWithValue("@Date", Date.Now)
            cmd.ExecuteNonQuery()
            ' For suppliers, the same batch runs again with every dbo.SupplierLedgerBook replaced
            ' by dbo.LedgerBook, reusing the same parameters and @Date. Each ExecuteNonQuery is a
            ' separate batch, so @OldOpenings can be declared again.
            If supplier Then
                cmd.CommandText = sql.Replace("dbo.SupplierLedgerBook", "dbo.LedgerBook")
                cmd.ExecuteNonQuery()
            End If
        End Using
    End Sub
End Module
''' <summary>
''' Attaches handlers to controls the caller owns and removes them in Detach. The DataTable passed
''' in is read for matches but never changed.
''' </summary>
Public Class LedgerPartyLookup
    ReadOnly combo As ComboBox
    ReadOnly codeBox As TextBox
    ReadOnly allParties As DataTable
    ReadOnly codeColumn As String
    ReadOnly nameColumn As String
    ''' <summary>
    ''' Maps trimmed codes to rows from the full table without regard to case. Blank codes are
    ''' skipped, and a repeated code keeps the later row.
    ''' </summary>
    Private ReadOnly codes As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Debounces name filtering to run 150 ms after the last keystroke.
    ''' </summary>
    Private ReadOnly delay As New Timer With {.Interval = 150}
    ''' <summary>
    ''' Set while this class changes the controls, so that its own TextUpdate, SelectedIndexChanged
    ''' and TextChanged handlers ignore those changes.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' The last committed row, restored when typed text cannot be resolved.
    ''' </summary>
    Private lastRow As DataRow
    Public Event SelectionChanged(row As DataRow)
    Private currentView As DataView

    ''' <summary>
    ''' Folds Arabic hamza forms, taa marbuta and alef maqsura to one base letter and strips
    ''' tatweel. Both the query and the names pass through it, so spelling variants still match;
    ''' Nothing becomes "".
    ''' </summary>
    Public Shared Function NormalizeSearch(value As String) As String
        Return If(value, "").Trim().Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي").Replace("ؤ", "و").Replace("ئ", "ي").Replace("ـ", "")
    End Function

    Sub New(owner As Form, names As ComboBox, code As TextBox,
            table As DataTable, codeField As String, nameField As String)
        combo = names
        codeBox = code
        codeColumn = codeField
        nameColumn = nameField
        allParties = table
        For Each row As DataRow In table.Rows
            Dim current = Convert.ToString(row(codeColumn)).Trim()
            If current <> "" Then codes(current) = row
        Next

        busy = True
        Try
            combo.DataSource = Nothing
            combo.Items.Clear()
            combo.DropDownStyle = ComboBoxStyle.DropDown
            combo.AutoCompleteMode = AutoCompleteMode.None
            combo.ValueMember = ""
            combo.DisplayMember = nameColumn
            ' The list starts with the first rows of the table, up to the Matches cap, with
            ' nothing selected.
            BindRows(Matches(""))
            combo.SelectedIndex = -1
            If codeBox IsNot Nothing Then
                codeBox.ReadOnly = False
            End If
        Finally
            busy = False
        End Try

        AddHandler combo.TextUpdate, AddressOf NameEdited
        AddHandler combo.SelectedIndexChanged, AddressOf Selected
        If codeBox IsNot Nothing Then
            AddHandler codeBox.TextChanged, AddressOf CodeEdited
        End If
        AddHandler delay.Tick, AddressOf FilterNames
        ' The timer is also disposed when the owner form is disposed, even without a call to
        ' Detach.
        AddHandler owner.Disposed, AddressOf delay.Dispose
        AddHandler combo.Leave, AddressOf ComboLeave
        AddHandler combo.KeyDown, AddressOf ComboKeyDown
    End Sub

    ''' <summary>
    ''' Rebinds the unfiltered capped list and selects chosen. When chosen falls past the cap, a
    ''' copy is appended at the end so it can still be selected.
    ''' </summary>
    Private Sub BindAllWithChosen(chosen As DataRow)
        Dim rows = Matches("")
        ' Convertir siempre a String con Convert.ToString porque columnas
        ' pueden venir numéricas desde SQL (e.g. CodeNumber INT) y
        ' un cast implícito String <- Int32 lanza InvalidCastException.
        Dim wanted = Convert.ToString(chosen(codeColumn)).Trim()
        Dim found = -1
        For i = 0 To rows.Rows.Count - 1
            If Convert.ToString(rows.Rows(i)(codeColumn)).Trim() = wanted Then
                found = i
                Exit For
            End If
        Next
        If found < 0 Then
            ' ImportRow adds a copy, so SelectedRow then returns that copy, not the row from the
            ' original table.
            rows.ImportRow(chosen)
            found = rows.Rows.Count - 1
        End If
        BindRows(rows)
        combo.SelectedIndex = found
    End Sub

    Private Sub ComboLeave(sender As Object, e As EventArgs)
        CommitTypedText()
    End Sub

    Private Sub ComboKeyDown(sender As Object, e As KeyEventArgs)
        ' Enter passes pickFirst, so the first match is taken even when several names match; Leave
        ' needs a single match.
        If e.KeyCode = Keys.Enter Then CommitTypedText(True)
    End Sub

    Public Sub Detach()
        delay.Stop()
        RemoveHandler combo.TextUpdate, AddressOf NameEdited
        RemoveHandler combo.SelectedIndexChanged, AddressOf Selected
        If codeBox IsNot Nothing Then
            RemoveHandler codeBox.TextChanged, AddressOf CodeEdited
        End If
        RemoveHandler delay.Tick, AddressOf FilterNames
        RemoveHandler combo.Leave, AddressOf ComboLeave
        RemoveHandler combo.KeyDown, AddressOf ComboKeyDown
        delay.Dispose()
    End Sub

    ''' <summary>Selecciona una fila desde una ventana externa, manteniendo coherentes código y nombre.</summary>
    Public Sub SelectRow(row As DataRow)
        ' Passing Nothing clears both controls and raises SelectionChanged with Nothing.
        ShowChosen(row)
        RaiseEvent SelectionChanged(row)
    End Sub

    ''' <summary>
    ''' Returns "" unless the combo text equals the selected row's name exactly and the code box,
    ''' when present, holds that row's code. Editing either control therefore cancels the selection.
    ''' </summary>
    Public ReadOnly Property SelectedCode As String
        Get
            Dim row = TryCast(combo.SelectedItem, DataRowView)
            If row Is Nothing OrElse combo.Text <> Convert.ToString(row(nameColumn)) Then Return ""
            If codeBox IsNot Nothing AndAlso
               codeBox.Text.Trim() <> Convert.ToString(row(codeColumn)).Trim() Then Return ""
            Return Convert.ToString(row(codeColumn)).Trim()
        End Get
    End Property

    Public ReadOnly Property SelectedRow As DataRow
        Get
            ' The cast is safe because a non-empty SelectedCode implies SelectedItem is a
            ' DataRowView.
            Return If(SelectedCode = "", Nothing, CType(combo.SelectedItem, DataRowView).Row)
        End Get
    End Property

    Private Function Matches(query As String) As DataTable
        Dim result = allParties.Clone()
        Dim needle = NormalizeSearch(query)
        For Each row As DataRow In allParties.Rows
            ' Matches a substring of the normalized name, so a query typed with one letter variant
            ' still finds names spelled with another. An empty query returns the first rows in
            ' table order.
            If needle = "" OrElse
               NormalizeSearch(Convert.ToString(row(nameColumn))).IndexOf(needle,
                    StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                result.ImportRow(row)
                ' Si vamos a mostrar demasiados, parar temprano; demasiados resultados
                ' hacen el popup masivo y es un coste enorme.
                If result.Rows.Count >= 100 Then Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The combo items are DataRowView objects from a view kept in currentView, and DisplayMember
    ''' shows the name column.
    ''' </summary>
    Private Sub BindRows(rows As DataTable)
        currentView = New DataView(rows)
        combo.BeginUpdate()
        Try
            combo.SelectedIndex = -1
            combo.Items.Clear()
            For Each row As DataRowView In currentView
                combo.Items.Add(row)
            Next
        Finally
            combo.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the code box under busy keeps CodeEdited from reacting. Listeners learn that no row
    ''' is selected, and restarting the timer delays filtering until typing pauses.
    ''' </summary>
    Private Sub NameEdited(sender As Object, e As EventArgs)
        If busy Then Return
        busy = True
        If codeBox IsNot Nothing Then codeBox.Clear()
        busy = False
        RaiseEvent SelectionChanged(Nothing)
        delay.Stop()
        delay.Start()
    End Sub

    ''' <summary>
    ''' Rebinding the items clears the combo text, so the text and caret are saved first and
    ''' restored after. The drop-down opens only while the combo has focus and there is at least one
    ''' match.
    ''' </summary>
    Private Sub FilterNames(sender As Object, e As EventArgs)
        delay.Stop()
        If combo.IsDisposed Then Return
        Dim text = combo.Text
        Dim position = combo.SelectionStart
        busy = True
        Try
            Dim rows = Matches(text)
            BindRows(rows)
            combo.SelectedIndex = -1
            combo.Text = text
            If combo.Focused Then
                combo.DroppedDown = rows.Rows.Count > 0
            End If
            combo.SelectionStart = Math.Min(position, combo.Text.Length)
            combo.SelectionLength = 0
        Finally
            busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps an existing valid selection. Otherwise one match, or any matches when pickFirst is
    ''' set, resolves to the first one, and unresolvable text falls back to lastRow. With text
    ''' matching three names, Leave restores lastRow and Enter takes the first; blank text clears
    ''' the selection.
    ''' </summary>
    Private Sub CommitTypedText(Optional pickFirst As Boolean = False)
        If busy OrElse combo.IsDisposed Then Return
        delay.Stop()

        If SelectedCode <> "" Then Exit Sub
        Dim text As String = combo.Text.Trim()
        Dim chosen As DataRow = Nothing
        If text <> "" Then
            Dim rows = Matches(text)

            If rows.Rows.Count = 1 OrElse (pickFirst AndAlso rows.Rows.Count > 0) Then
                ' Resolver por la primera fila (sea 1 o varios empezando con lo
                ' que el usuario tecleó). Si el código está duplicado entre
                ' filas (anomalía), ganará el que el dictionary tenga al final;
                ' aceptable porque casi nunca ocurre.
                Dim chosenCode = Convert.ToString(rows.Rows(0)(codeColumn)).Trim()
                ' Matches returns copies, so looking up the code recovers the original row from
                ' allParties. Rows with a blank code are not in codes, so the copy is used for
                ' them.
                If Not codes.TryGetValue(chosenCode, chosen) Then
                    chosen = rows.Rows(0)
                End If
            End If
            If chosen Is Nothing Then
                chosen = lastRow
            End If
        End If

        ShowChosen(chosen)
        RaiseEvent SelectionChanged(chosen)
    End Sub

    ''' <summary>
    ''' Muestra la selección elegida. Restaura SIEMPRE la lista completa para
    ''' que al reabrir el combo sin teclear nada se vean todos los registros,
    ''' y no sólo el que elegiste.
    ''' </summary>
    Private Sub ShowChosen(chosen As DataRow)
        ' The code box receives the untrimmed code, which still satisfies the trimmed comparison
        ' in SelectedCode.
        busy = True
        Try
            combo.DroppedDown = False
            If chosen IsNot Nothing Then
                BindAllWithChosen(chosen)   ' reabrir SIN teclear enseña toda la lista
                If codeBox IsNot Nothing Then
                    codeBox.Text = Convert.ToString(chosen(codeColumn))
                End If
                lastRow = chosen
            Else
                BindRows(Matches(""))
                combo.SelectedIndex = -1
                combo.Text = ""
                If codeBox IsNot Nothing Then
                    codeBox.Clear()
                End If
            End If
        Finally
            busy = False
        End Try
    End Sub

    ''' <summary>Escapa % ' [ ] * para una cadena de filtro DataView.</summary>
    Public Shared Function EscapeFilter(value As String) As String
        ' Brackets make LIKE treat %, *, [ and ] literally, and doubling ' keeps the value inside
        ' a filter string literal; for example, 50% becomes 50[%].
        Dim sb As New Text.StringBuilder()
        For Each ch As Char In value
            Select Case ch
                Case "'"c : sb.Append("''")
                Case "["c : sb.Append("[[]")
                Case "]"c : sb.Append("[]]")
                Case "%"c : sb.Append("[%]")
                Case "*"c : sb.Append("[*]")
                Case Else : sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Handles a pick from the list: it writes the row's code into the box under busy, remembers
    ''' the row and announces it.
    ''' </summary>
    Private Sub Selected(sender As Object, e As EventArgs)
        If busy Then Return
        delay.Stop()
        Dim row = TryCast(combo.SelectedItem, DataRowView)
        busy = True
        If codeBox IsNot Nothing Then
            codeBox.Text = If(row Is Nothing, "", Convert.ToString(row(codeColumn)))
        End If
        busy = False
        If row IsNot Nothing Then lastRow = row.Row
        RaiseEvent SelectionChanged(If(row Is Nothing, Nothing, row.Row))
    End Sub

    ''' <summary>
    ''' Looks up the code exactly, after trimming and without regard to case. A known code selects
    ''' its row, an empty box shows the unfiltered list, and an unknown code binds an empty list and
    ''' clears the name. Either way listeners receive the row or Nothing.
    ''' </summary>
    Private Sub CodeEdited(sender As Object, e As EventArgs)
        If busy Then Return
        delay.Stop()
        Dim row As DataRow = Nothing
        codes.TryGetValue(codeBox.Text.Trim(), row)
        busy = True
        Try
            If row IsNot Nothing Then
                BindAllWithChosen(row)
            Else
                BindRows(If(codeBox.Text.Trim() = "", Matches(""), allParties.Clone()))
                combo.SelectedIndex = -1
                combo.Text = ""
            End If
        Finally
            busy = False
        End Try
        If row IsNot Nothing Then lastRow = row
        RaiseEvent SelectionChanged(row)
    End Sub
End Class
