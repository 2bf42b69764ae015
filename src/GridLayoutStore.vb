' Saves a DataGridView's column order, visibility, widths, fill weights and font size to a JSON
' file for each key under local application data, and restores them when a screen opens. Attach
' first captures the grid's current layout as the defaults, then restores the saved file, then
' hooks the grid's events. Column moves, resizes and visibility changes restart a 700 ms timer, so
' one save happens after changes stop; closing the form also saves. The applying flag blocks saves
' and timer restarts while a layout is being applied. LocalScreenSettings keeps separate
' name/value strings for each key in its own file and rewrites that file on every set.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports Newtonsoft.Json

''' <summary>طبقة قراءة بيانات التخطيط المحفوظ لكل عمود (للو احتاجها كود تاني)</summary>
Public Class GridColumnLayout
    ''' <summary>
    ''' Apply matches this name against the grid's columns and skips entries whose column no longer
    ''' exists.
    ''' </summary>
    Public Property Name As String = ""
    Public Property DisplayIndex As Integer
    Public Property Visible As Boolean = True
    Public Property Width As Integer
    Public Property FillWeight As Single
End Class

''' <summary>شكل ملف التخطيط المحفوظ</summary>
Public Class GridLayoutData
    Public Property Version As Integer = 1
    ''' <summary>
    ''' Apply uses this only when it is strictly between 6 and 16 and differs from the current size
    ''' by more than 0.05.
    ''' </summary>
    Public Property FontSize As Single
    Public Property Columns As New List(Of GridColumnLayout)
End Class

''' <summary>
''' مخزن تخطيط الجريد (DataGridView) — يحفظ ترتيب الأعمدة وظهورها وحجم الخط
''' في ملف JSON لكل شاشة على الجهاز ده، ويطبّقه عند فتح الشاشة تاني.
''' </summary>
Public NotInheritable Class GridLayoutStore

    Private ReadOnly grid As DataGridView
    Private ReadOnly key As String
    ''' <summary>
    ''' Names are matched case-insensitively. Apply never changes these columns' visibility, and the
    ''' header menu does not list them.
    ''' </summary>
    Private ReadOnly excluded As HashSet(Of String)
    ''' <summary>
    ''' Captured in the constructor before Restore runs, so ResetToDefaults goes back to the grid's
    ''' starting layout rather than to the saved one.
    ''' </summary>
    Private ReadOnly defaults As GridLayoutData
    ''' <summary>
    ''' Debounce: each layout event stops and restarts the timer, so a save runs only after 700 ms
    ''' pass with no further change.
    ''' </summary>
    Private ReadOnly saveTimer As New Timer() With {.Interval = 700}
    ''' <summary>
    ''' True only inside Apply, so the events raised by its own column changes neither schedule nor
    ''' perform a save.
    ''' </summary>
    Private applying As Boolean = False
    ''' <summary>
    ''' Kept so the previous menu can be disposed when a new one opens, and when the grid is
    ''' disposed.
    ''' </summary>
    Private headerMenu As ContextMenuStrip

    ' أحجام خط جاهزة للاختيار (صغير/عادي/كبير/كبير جداً)
    Public Shared ReadOnly FontSizes() As Single = {8.25F, 9.0F, 10.0F, 11.0F}

    ''' <summary>
    ''' Last applied or initial size. Snapshot writes it out, and the font menu uses it to decide
    ''' which item is checked.
    ''' </summary>
    Private fontSize As Single

    Private Sub New(grid As DataGridView, key As String, excluded As IEnumerable(Of String))
        Me.grid = grid
        Me.key = key
        Me.excluded = New HashSet(Of String)(If(excluded, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' Must be set before Snapshot, because Snapshot records fontSize into the defaults.
        fontSize = CurrentFont().Size
        defaults = Snapshot()
    End Sub

    ' نقطة الدخول: بترتبط بالجريد وبتطبّق التخطيط المحفوظ
    Public Shared Function Attach(grid As DataGridView, key As String, Optional excluded As IEnumerable(Of String) = Nothing) As GridLayoutStore
        Dim store As New GridLayoutStore(grid, key, excluded)
        ' Runs before the handlers are attached, so restoring cannot schedule a save.
        store.Restore()

        AddHandler grid.ColumnDisplayIndexChanged, AddressOf store.OnLayoutChanged
        AddHandler grid.ColumnWidthChanged, AddressOf store.OnLayoutChanged
        AddHandler grid.ColumnStateChanged, AddressOf store.OnColumnStateChanged
        AddHandler grid.ColumnHeaderMouseClick, AddressOf store.OnHeaderClick
        ' The timer is stopped before saving so that it fires once per burst of changes.
        AddHandler store.saveTimer.Tick, Sub()
                                             store.saveTimer.Stop()
                                             store.Save()
                                         End Sub
        AddHandler grid.Disposed, Sub()
                                      store.saveTimer.Stop()
                                      store.saveTimer.Dispose()
                                      If store.headerMenu IsNot Nothing Then store.headerMenu.Dispose()
                                  End Sub
        Dim pForm = grid.FindForm()
        ' FindForm returns Nothing if the grid is not yet on a form; in that case no save is
        ' hooked to form closing.
        If pForm IsNot Nothing Then AddHandler pForm.FormClosing, Sub() store.Save()
        Return store
    End Function

    Public ReadOnly Property CurrentFontSize As Single
        Get
            Return fontSize
        End Get
    End Property

    ''' <summary>
    ''' Every character other than a letter, digit, '.', '-' or '_' becomes '_'. For example,
    ''' "Sales/Invoices" maps to "Sales_Invoices.json", and "a b" and "a/b" share a file. The folder
    ''' is created on each call.
    ''' </summary>
    Private Shared Function LayoutPath(key As String) As String
        Dim dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TorreVel", "grid-layout")
        Directory.CreateDirectory(dir)
        Dim sb As New System.Text.StringBuilder()
        For Each ch In key
            sb.Append(If(Char.IsLetterOrDigit(ch) OrElse ch = "."c OrElse ch = "-"c OrElse ch = "_"c, ch, "_"c))
        Next
        Return Path.Combine(dir, sb.ToString() & ".json")
    End Function

    Private Function Snapshot() As GridLayoutData
        Dim data As New GridLayoutData() With {.FontSize = fontSize}
        For Each col As DataGridViewColumn In grid.Columns
            data.Columns.Add(New GridColumnLayout() With {
                .Name = col.Name, .DisplayIndex = col.DisplayIndex,
                .Visible = col.Visible, .Width = col.Width, .FillWeight = col.FillWeight})
        Next
        Return data
    End Function

    Public Sub Save()
        If applying Then Exit Sub
        ' Write and serialization errors are swallowed, so a failed save leaves the old file and
        ' raises nothing.
        Try
            File.WriteAllText(LayoutPath(key), JsonConvert.SerializeObject(Snapshot(), Formatting.Indented), System.Text.Encoding.UTF8)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A missing file, unreadable JSON or a null result leaves the grid exactly as designed.
    ''' </summary>
    Private Sub Restore()
        Try
            Dim path = LayoutPath(key)
            If Not File.Exists(path) Then Exit Sub
            Dim data = JsonConvert.DeserializeObject(Of GridLayoutData)(File.ReadAllText(path, System.Text.Encoding.UTF8))
            If data IsNot Nothing Then Apply(data)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs in two passes: first visibility and size for each column, then display order. Font
    ''' changes pass persist:=False so no save happens in the middle of applying.
    ''' </summary>
    Private Sub Apply(data As GridLayoutData)
        applying = True
        Try
            If data.FontSize > 6 AndAlso data.FontSize < 16 AndAlso Math.Abs(data.FontSize - fontSize) > 0.05F Then
                SetFontSize(data.FontSize, persist:=False)
            End If
            For Each c As GridColumnLayout In data.Columns
                If Not grid.Columns.Contains(c.Name) Then Continue For
                Dim col = grid.Columns(c.Name)
                If Not excluded.Contains(col.Name) Then col.Visible = c.Visible

                ' Fill columns get their size from FillWeight, so only a positive weight is
                ' applied. Other columns take the saved width only if it is at least MinimumWidth.
                If col.InheritedAutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                    If c.FillWeight > 0 Then col.FillWeight = c.FillWeight
                Else
                    If c.Width >= col.MinimumWidth Then col.Width = c.Width
                End If
            Next
            ' Indices are assigned in ascending saved order and clamped to 0..Count-1. For
            ' example, a saved index of 7 on a 5-column grid becomes 4.
            For Each c As GridColumnLayout In data.Columns.OrderBy(Function(x) x.DisplayIndex)
                If grid.Columns.Contains(c.Name) Then
                    grid.Columns(c.Name).DisplayIndex = Math.Max(0, Math.Min(grid.Columns.Count - 1, c.DisplayIndex))
                End If
            Next
        Finally
            applying = False
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the captured defaults, including the original font size when it lies within
    ''' Apply's range, then writes them to the file.
    ''' </summary>
    Public Sub ResetToDefaults()
        Apply(defaults)
        Save()
    End Sub

    ' ── حجم الخط ───────────────────────────────────────────────
    Private Function CurrentFont() As Font
        ' Prefers the row style font, then the default cell style font, then the grid's own font,
        ' so the result is never a style left unset.
        Dim f = grid.RowsDefaultCellStyle.Font
        If f Is Nothing Then f = grid.DefaultCellStyle.Font
        If f Is Nothing Then f = grid.Font
        Return f
    End Function

    ''' <summary>
    ''' Builds the new font from the current family and style and sets it on both the row and
    ''' default cell styles. The header font changes only if the header style has its own font.
    ''' </summary>
    Public Sub SetFontSize(size As Single, Optional persist As Boolean = True)
        fontSize = size
        Dim f = CurrentFont()
        Dim newFont = New Font(f.FontFamily, size, f.Style)
        grid.RowsDefaultCellStyle.Font = newFont
        grid.DefaultCellStyle.Font = newFont
        Dim hf = grid.ColumnHeadersDefaultCellStyle.Font
        If hf IsNot Nothing Then grid.ColumnHeadersDefaultCellStyle.Font = New Font(hf.FontFamily, size, hf.Style)

        ' The row height is the font height rounded up plus 8 pixels of padding. For example, 15.2
        ' becomes 16, giving 24. Existing rows are resized too, not just the template.
        Dim rowH As Integer = CInt(Math.Ceiling(newFont.GetHeight())) + 8
        grid.RowTemplate.Height = rowH
        For Each r As DataGridViewRow In grid.Rows
            r.Height = rowH
        Next
        If persist Then Save()
    End Sub

    ' ── تغيير الترتيب/العرض → حفظ بعد توقف السحب ─────────────────────────
    Private Sub OnLayoutChanged(sender As Object, e As DataGridViewColumnEventArgs)
        If applying Then Exit Sub
        saveTimer.Stop() : saveTimer.Start()
    End Sub

    Private Sub OnColumnStateChanged(sender As Object, e As DataGridViewColumnStateChangedEventArgs)
        ' Other state changes, such as selection or freezing, are ignored; only Visible changes
        ' trigger a save.
        If applying OrElse Not e.StateChanged = DataGridViewElementStates.Visible Then Exit Sub
        saveTimer.Stop() : saveTimer.Start()
    End Sub

    ' ── قائمة الكليك اليمين على الهيدر: أعمدة + حجم خط + رجوع ───────────
    Private Sub OnHeaderClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' The menu is rebuilt on every right-click so that its checks reflect the current
        ' visibility and font size.
        If headerMenu IsNot Nothing Then headerMenu.Dispose()
        Dim menu As New ContextMenuStrip() With {.RightToLeft = RightToLeft.Yes}
        headerMenu = menu

        ' 1) إظهار/إخفاء الأعمدة (الترتيب بسحب العناوين نفسه وبيتحفظ لوحده)
        Dim colsMenu As New ToolStripMenuItem("الأعمدة الظاهرة")
        ' Listed in display order. Excluded columns and columns with blank header text are left
        ' out.
        For Each col As DataGridViewColumn In grid.Columns.Cast(Of DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex)
            If excluded.Contains(col.Name) OrElse String.IsNullOrWhiteSpace(col.HeaderText) Then Continue For
            Dim item As New ToolStripMenuItem(col.HeaderText) With {.Checked = col.Visible, .CheckOnClick = True}
            ' A per-iteration copy, so each handler toggles its own column.
            Dim captured = col
            ' Changing Visible raises ColumnStateChanged, which schedules the debounced save.
            AddHandler item.CheckedChanged, Sub() captured.Visible = item.Checked
            colsMenu.DropDownItems.Add(item)
        Next
        menu.Items.Add(colsMenu)

        ' 2) حجم الخط
        Dim fontMenu As New ToolStripMenuItem("حجم الخط")
        ' Indexed in step with FontSizes; both hold four entries.
        Dim labels() As String = {"صغير", "عادي", "كبير", "كبير جداً"}
        For i As Integer = 0 To FontSizes.Length - 1
            Dim size = FontSizes(i)
            Dim item As New ToolStripMenuItem(labels(i)) With {.Checked = Math.Abs(fontSize - size) < 0.1F}
            ' size is declared inside the loop, so each item's lambda keeps its own value.
            ' SetFontSize here saves immediately.
            AddHandler item.Click, Sub() SetFontSize(size)
            fontMenu.DropDownItems.Add(item)
        Next
        menu.Items.Add(fontMenu)

        ' 3) رجوع
        menu.Items.Add(New ToolStripSeparator())
        menu.Items.Add("رجوع للترتيب الافتراضي", Nothing, Sub() ResetToDefaults())

        Dim note = menu.Items.Add("اسحب عنوان العمود لتغيير ترتيبه · الترتيب بيتحفظ على الجهاز ده")
        ' Disabled, so it shows only as a hint and cannot be clicked.
        note.Enabled = False

        menu.Show(Cursor.Position)
    End Sub

End Class

''' <summary>
''' مخزن إعدادات الشاشة المحلية بالكامل (مش في قاعدة البيانات):
''' أي إعداد من الإعدادات اللي المستخدم بيبدّله (إخفاء عمود/صف/حقل/خيار)
''' بيتحفظ على الجهاز ده بس، ولا بيروح للسيرفر ومبيأثرش على حد تاني.
''' </summary>
Public NotInheritable Class LocalScreenSettings

    Private ReadOnly filePath As String
    Private ReadOnly values As Dictionary(Of String, String)

    Private Sub New(filePath As String, values As Dictionary(Of String, String))
        Me.filePath = filePath
        Me.values = values
    End Sub

    ''' <summary>
    ''' Uses the same key sanitizing as the grid layout path, but a separate folder. Loaded entries
    ''' are copied into a case-insensitive dictionary, so if two keys differ only in case, the later
    ''' one wins. A missing or unreadable file gives empty settings.
    ''' </summary>
    Public Shared Function Load(key As String) As LocalScreenSettings
        Dim dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TorreVel", "screen-settings")
        Dim sb As New System.Text.StringBuilder()
        For Each ch In key
            sb.Append(If(Char.IsLetterOrDigit(ch) OrElse ch = "."c OrElse ch = "-"c OrElse ch = "_"c, ch, "_"c))
        Next
        Dim filePath = Path.Combine(dir, sb.ToString() & ".json")

        Dim values As Dictionary(Of String, String) = Nothing
        Try
            If File.Exists(filePath) Then
                Dim loaded = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText(filePath, System.Text.Encoding.UTF8))
                If loaded IsNot Nothing Then
                    values = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each kv In loaded
                        values(kv.Key) = kv.Value
                    Next
                End If
            End If
        Catch
            values = Nothing
        End Try

        Return New LocalScreenSettings(filePath, If(values, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)))
    End Function

    Public Function GetBool(name As String, defaultValue As Boolean) As Boolean
        Dim raw As String = Nothing
        Dim parsed As Boolean
        ' A missing key or text that is not "True" or "False" (any case) returns the default.
        If values.TryGetValue(name, raw) AndAlso Boolean.TryParse(raw, parsed) Then Return parsed
        Return defaultValue
    End Function

    Public Function GetText(name As String, defaultValue As String) As String
        Dim raw As String = Nothing
        ' A key present with a null value also falls back to the default.
        If values.TryGetValue(name, raw) AndAlso raw IsNot Nothing Then Return raw
        Return defaultValue
    End Function

    Public Function GetDecimal(name As String, defaultValue As Decimal) As Decimal
        Dim raw As String = Nothing
        Dim parsed As Decimal
        ' Parsed with the invariant culture to match SetValue's output, so "1.5" reads the same on
        ' every machine locale.
        If values.TryGetValue(name, raw) AndAlso Decimal.TryParse(raw, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, parsed) Then Return parsed
        Return defaultValue
    End Function

    Public Sub SetValue(name As String, value As Object)
        ' Stored as invariant text; for example, 1.5D becomes "1.5" and True becomes "True".
        values(name) = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        ' The whole dictionary is rewritten on every call. If the write fails, the new value stays
        ' in memory only.
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            File.WriteAllText(filePath, JsonConvert.SerializeObject(values, Formatting.Indented), System.Text.Encoding.UTF8)
        Catch
        End Try
    End Sub

End Class
