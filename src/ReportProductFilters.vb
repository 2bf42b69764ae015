' Supplies shared filter pieces for product reports: SQL fragments for the category column and its
' joins, a product-type WHERE clause, and setup for the company, category and product-type combo
' boxes. Each combo gets AllText as item 0 before anything else, so index 0 is always selectable.
' SelectedCompany and ProductTypeFilterSql turn the user's choice back into a filter value. The
' SQL fragments assume the product table is aliased p, and CategorySql resolves only when
' CategoryJoinSql is in the same query.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Module ReportProductFilters

    ' ثوابت مفاتيح التصنيفات لتوحيد القيمة عبر كل التقارير
    Public Const AllText As String = "الكل"
    Public Const TypeNormal As String = "عادي"
    Public Const TypeService As String = "صنف خدمة"
    Public Const TypeScheduled As String = "صنف جدول"
    Public Const TypeCold As String = "صنف ثلاجة"
    Public Const TypeShort As String = "صنف نواقص"
    ' النعت القياسي لعمود القسم: الجدول الجديد = اسم الفئة الكبيرة، مع سقوط للفئة الصغيرة القديمة
    ' إذا لم يربط أي صنف بجدول الفئات بعد. مسافات أول وآخر تلقائيًا.
    Public Const CategorySql As String = "LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N''))))"
    ''' <summary>
    ''' Defines the sc and cat aliases that CategorySql uses; both are LEFT joins, so products with
    ''' no subcategory still appear.
    ''' </summary>
    Public Const CategoryJoinSql As String = " LEFT JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID LEFT JOIN dbo.Category cat ON cat.CategoryID = sc.CategoryID "

    ''' <summary>يفرّغ صفوف كل DataGridView داخل لوحة/نافذة تقرير قبل إعادة التوليد في حلقة.</summary>
    Public Sub ClearReportGrids(root As Control)
        ' Grids are handled directly; any other control is searched recursively for nested grids.
        If root Is Nothing Then Exit Sub
        For Each c As Control In root.Controls
            Dim g = TryCast(c, DataGridView)
            If g IsNot Nothing Then
                ' A bound grid is emptied by detaching its DataSource, because Rows.Clear throws
                ' on a data-bound DataGridView.
                If g.DataSource IsNot Nothing Then
                    g.DataSource = Nothing
                ElseIf Not g.IsDisposed Then
                    g.Rows.Clear()
                End If
            Else
                ClearReportGrids(c)
            End If
        Next
    End Sub

    ''' <summary>يملأ قائمة الشركات المنتجة بنمط autocomplete: الخيار الأول "الكل".</summary>
    Public Sub SetupCompanyCombo(combo As ComboBox, connectionString As String)
        ' DropDown with SuggestAppend lets the user type a name and be offered matching list
        ' items.
        combo.DropDownStyle = ComboBoxStyle.DropDown
        combo.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        combo.AutoCompleteSource = AutoCompleteSource.ListItems
        combo.Items.Clear()
        combo.Items.Add(AllText)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' If the schema lacks the producer columns, the combo is disabled; SelectedCompany
                ' then returns an empty string, meaning no filter.
                If Not HasProducerCompanies(cn) Then
                    combo.Enabled = False
                Else
                    ' Lists only vendors that some product refers to, trimmed, de-duplicated and
                    ' with blank names removed, so GetString never reads a NULL.
                    Using cmd As New SqlCommand("SELECT DISTINCT LTRIM(RTRIM(cv.Name)) FROM dbo.Companies_Vendor cv WHERE EXISTS(SELECT 1 FROM dbo.Product p WHERE p.ProducerCompanyID = cv.ID) AND LTRIM(RTRIM(ISNULL(cv.Name,N''))) <> N'' ORDER BY 1", cn), dr = cmd.ExecuteReader
                        While dr.Read() : combo.Items.Add(dr.GetString(0)) : End While
                    End Using
                End If
            End Using
        Catch
            ' Any database error also disables the combo, leaving AllText as its only item.
            combo.Enabled = False
        End Try
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>يملأ قائمة التصنيفات الرئيسية: الخيار الأول "الكل".</summary>
    Public Sub SetupCategoryCombo(combo As ComboBox, connectionString As String)
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.Items.Clear()
        combo.Items.Add(AllText)
        Try
            Using cn As New SqlConnection(connectionString), cmd As New SqlCommand("SELECT DISTINCT LTRIM(RTRIM(CategoryName)) FROM dbo.Category WHERE LTRIM(RTRIM(ISNULL(CategoryName,N'')))<>N'' ORDER BY 1", cn)
                cn.Open()
                Using drCat = cmd.ExecuteReader
                    While drCat.Read() : combo.Items.Add(drCat.GetString(0)) : End While
                End Using
            End Using
        Catch
        End Try
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>يملأ قائمة التصنيفات الستة ويختار "الكل".</summary>
    Public Sub SetupProductTypeCombo(combo As ComboBox)
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.Items.Clear() : combo.Items.AddRange({AllText, TypeNormal, TypeService, TypeScheduled, TypeCold, TypeShort}) : combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Needs an already open connection; COL_LENGTH returns NULL for a missing table or column, so
    ''' any missing part gives False.
    ''' </summary>
    Public Function HasProducerCompanies(cn As SqlConnection) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Companies_Vendor','ID') IS NOT NULL AND COL_LENGTH('dbo.Companies_Vendor','Name') IS NOT NULL AND COL_LENGTH('dbo.Product','ProducerCompanyID') IS NOT NULL THEN 1 ELSE 0 END", cn) : Return CInt(cmd.ExecuteScalar()) = 1 : End Using
    End Function

    Public Function SelectedCompany(combo As ComboBox) As String
        Dim v = (combo.Text & "").Trim()
        ' Returns an empty string for no filter. Nothing, returned at the end, means the typed
        ' text matched no list item.
        If Not combo.Enabled OrElse v = "" OrElse v = AllText Then Return ""
        For Each item In combo.Items
            ' The match ignores case but returns the list's own spelling, e.g. typed " abc "
            ' against the item "ABC" gives "ABC".
            If String.Equals(Convert.ToString(item), v, StringComparison.CurrentCultureIgnoreCase) Then Return Convert.ToString(item)
        Next
        Return Nothing
    End Function

    ''' <summary>يرجع شرط SQL التو لتصنيف الصنف المحدد. إذا كان "الكل" يرجع فراغ.
    ''' يُستخدم مع alias = p على جدول Product: p.IsXxxProduct.</summary>
    Public Function ProductTypeFilterSql(selectedType As String) As String
        ' Compares against the module constants, so a combo's selected text can be passed
        ' directly; each fragment starts with AND and must follow an existing WHERE.
        Select Case selectedType
            Case TypeService : Return " AND ISNULL(p.IsServiceProduct,0)=1 "
            Case TypeScheduled : Return " AND ISNULL(p.IsDrugProduct,0)=1 "
            Case TypeCold : Return " AND ISNULL(p.IsColdProduct,0)=1 "
            Case TypeShort : Return " AND ISNULL(p.IsShortProduct,0)=1 "
            ' Normal means all four flags are 0; a NULL flag counts as 0.
            Case TypeNormal : Return " AND ISNULL(p.IsServiceProduct,0)=0 AND ISNULL(p.IsDrugProduct,0)=0 AND ISNULL(p.IsColdProduct,0)=0 AND ISNULL(p.IsShortProduct,0)=0 "
            Case Else : Return ""
        End Select
    End Function

End Module
