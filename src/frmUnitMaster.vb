' Maintains the UnitMaster table through a form with a grid and three text boxes for the unit ID
' and its two names. Load calls ProductUnitHelper, fills the grid and resets the form. Clicking a
' grid row copies its cells into the text boxes and moves the buttons from save mode to
' update/delete mode. Save, update and delete each write on a fresh connection and call
' ProductUnitHelper.InvalidateProductUnitCaches(0). They then reload the grid and reset the form,
' so the grid shows the table after every change.
Imports System.Data.SqlClient

Public Class frmUnitMaster

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmUnitMaster_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The helper call comes before GetData, so the grid query runs only after it.
        ProductUnitHelper.EnsureUnitMasterSchema()
        GetData()
        ResetForm()
    End Sub

    ''' <summary>
    ''' Returns to insert mode with only Save enabled, so Update and Delete need a grid row to be
    ''' picked again.
    ''' </summary>
    Private Sub ResetForm()
        txtUnitID.Text = ""
        txtArabicName.Text = ""
        txtEnglishName.Text = ""

        btnSave.Enabled = True
        btnUpdate.Enabled = False
        btnDelete.Enabled = False

        txtArabicName.Focus()
    End Sub

    Sub GetData()
        ' Clearing first keeps repeated calls after each change from duplicating rows. The column
        ' order is ID, Arabic name, English name, which dgw_MouseClick reads by index.
        dgw.Rows.Clear()

        For Each row As ProductUnitHelper.UnitDefinition In ProductUnitHelper.GetAllUnitDefinitions()
            dgw.Rows.Add(row.UnitID, row.ArabicName, row.EnglishName)
        Next
    End Sub

    ''' <summary>
    ''' Checks the Arabic name first, so when both names are blank only its message shows and focus
    ''' lands on it.
    ''' </summary>
    Private Function ValidateInputs() As Boolean

        If txtArabicName.Text.Trim() = "" Then
            MessageBox.Show("الرجاء كتابة الاسم العربي",
                            "",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            txtArabicName.Focus()
            Return False
        End If

        If txtEnglishName.Text.Trim() = "" Then
            MessageBox.Show("الرجاء كتابة الاسم الإنجليزي",
                            "",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            txtEnglishName.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Counts rows where either name matches, leaving out the row whose ID is excludeId. For
    ''' example, updating unit 5 to names that only unit 5 has returns False, while a match on unit
    ''' 7's English name alone returns True.
    ''' </summary>
    Private Function UnitExists(arabicName As String, englishName As String, Optional excludeId As Integer = 0) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()

            Dim sql As String = "SELECT COUNT(1) FROM UnitMaster WHERE (ArabicName=@a OR EnglishName=@e) AND UnitID<>@id"
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@a", arabicName.Trim())
                cmd.Parameters.AddWithValue("@e", englishName.Trim())
                cmd.Parameters.AddWithValue("@id", excludeId)

                Return (Val(cmd.ExecuteScalar()) > 0)
            End Using
        End Using
    End Function

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        If Not ValidateInputs() Then Exit Sub

        ' تحقق التكرار قبل الحفظ
        If UnitExists(txtArabicName.Text, txtEnglishName.Text, 0) Then
            MessageBox.Show("هذه الوحدة موجودة مسبقا", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("INSERT INTO UnitMaster(ArabicName,EnglishName) VALUES(@a,@e)", cn)
                cmd.Parameters.AddWithValue("@a", txtArabicName.Text.Trim())
                cmd.Parameters.AddWithValue("@e", txtEnglishName.Text.Trim())
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ProductUnitHelper.InvalidateProductUnitCaches(0)
        GetData()
        ResetForm()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click

        ' An empty ID means no row was picked, so nothing is updated.
        If txtUnitID.Text.Trim() = "" Then Exit Sub
        If Not ValidateInputs() Then Exit Sub

        ' Val reads the leading number in the ID text, and CInt turns it into the Integer that
        ' excludeId expects.
        If UnitExists(txtArabicName.Text, txtEnglishName.Text, CInt(Val(txtUnitID.Text))) Then
            MessageBox.Show("هذه الوحدة موجودة مسبقا", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE UnitMaster SET ArabicName=@a, EnglishName=@e WHERE UnitID=@id", cn)
                cmd.Parameters.AddWithValue("@a", txtArabicName.Text.Trim())
                cmd.Parameters.AddWithValue("@e", txtEnglishName.Text.Trim())
                cmd.Parameters.AddWithValue("@id", Val(txtUnitID.Text))
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ProductUnitHelper.InvalidateProductUnitCaches(0)
        GetData()
        ResetForm()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        If txtUnitID.Text.Trim() = "" Then Exit Sub

        ' The ID is read once, so the usage check and the delete use the same value.
        Dim id As Integer = CInt(Val(txtUnitID.Text))

        Using cn As New SqlConnection(cs)
            cn.Open()

            ' منع الحذف لو الوحدة مستخدمة في Product
            Using cmdCheck As New SqlCommand("SELECT COUNT(1) FROM Product WHERE LargeUnitID=@id OR MediumUnitID=@id OR SmallUnitID=@id", cn)
                cmdCheck.Parameters.AddWithValue("@id", id)

                If Val(cmdCheck.ExecuteScalar()) > 0 Then
                    MessageBox.Show("لا يمكن حذف الوحدة لأنها مستخدمة في الأصناف", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End Using
        End Using

        If MessageBox.Show("هل تريد حذف الوحدة؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub

        ' The second connection opens only after the dialog, so no connection stays open while the
        ' user answers.
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("DELETE FROM UnitMaster WHERE UnitID=@id", cn)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ProductUnitHelper.InvalidateProductUnitCaches(0)
        GetData()
        ResetForm()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetForm()
    End Sub

    Private Sub dgw_MouseClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseClick

        If dgw.SelectedRows.Count = 0 Then Exit Sub

        Dim row As DataGridViewRow = dgw.SelectedRows(0)

        ' The cell indexes follow the column order used in GetData.
        txtUnitID.Text = row.Cells(0).Value.ToString()
        txtArabicName.Text = row.Cells(1).Value.ToString()
        txtEnglishName.Text = row.Cells(2).Value.ToString()

        btnSave.Enabled = False
        btnUpdate.Enabled = True
        btnDelete.Enabled = True
    End Sub

End Class
