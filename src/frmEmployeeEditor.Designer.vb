<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tblPersonalMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpPersonalInfo As System.Windows.Forms.GroupBox
    Friend WithEvents tblPersonalInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpStatus As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents grpProgramUser As System.Windows.Forms.GroupBox
    Friend WithEvents tblProgramUser As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlBlank As System.Windows.Forms.Panel
    Friend WithEvents grpSalesLimits As System.Windows.Forms.GroupBox
    Friend WithEvents tblSalesLimits As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDiscountInfo As System.Windows.Forms.Label
    Friend WithEvents grpGeneralPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents tblPermissionsMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpWarehouseAccess As System.Windows.Forms.GroupBox
    Friend WithEvents grpPosPointAccess As System.Windows.Forms.GroupBox
    Friend WithEvents tblRolesMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpRoleInfo As System.Windows.Forms.GroupBox
    Friend WithEvents tblRoleInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpRoleButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents grpRoleScreens As System.Windows.Forms.GroupBox
    Friend WithEvents tblRoleScreens As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblRoleFilter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpRoleBulkButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tblSalaryMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSalaryInput As System.Windows.Forms.GroupBox
    Friend WithEvents tblSalaryInput As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpSalaryActions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tblRelativesMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpRelativeInput As System.Windows.Forms.GroupBox
    Friend WithEvents tblRelativeInput As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpRelativeActions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DataGridViewTextBoxColumn14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label

    Private ReadOnly _employeeId As Integer
    Private ReadOnly _copyMode As Boolean
    Private ReadOnly _permissionDefinitions As List(Of EmployeePermissionDefinition)

    Private _registrationId As Integer
    Private _rolesGrid As DataGridView
    Private _rolesPanelHost As TableLayoutPanel
    Private _chkSeller As System.Windows.Forms.CheckBox
    Private _cboCommissionType As System.Windows.Forms.ComboBox
    Private _nudCommission As System.Windows.Forms.NumericUpDown
End Class
