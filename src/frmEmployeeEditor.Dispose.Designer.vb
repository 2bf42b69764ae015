Partial Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private WithEvents nudTaxAmount As NumericUpDown
    Private WithEvents nudInsuranceDeduction As NumericUpDown
    Private WithEvents txtSalaryNotes As TextBox
    Private WithEvents btnAddSalary As Button
    Private WithEvents btnDeleteSalary As Button
    Private WithEvents dgvSalaryHistory As DataGridView
    Private WithEvents txtRelativeName As TextBox
    Private WithEvents cboRelativeRelationship As ComboBox
    Private WithEvents cboRelativeGender As ComboBox
    Private WithEvents dtRelativeBirthDate As DateTimePicker
    Private WithEvents chkRelativeWorking As CheckBox
    Private WithEvents btnAddRelative As Button
    Private WithEvents btnDeleteRelative As Button
    Private WithEvents dgvRelatives As DataGridView
End Class
