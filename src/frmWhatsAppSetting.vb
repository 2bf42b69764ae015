' Holds the state of a Windows Forms settings form: designer-declared controls, a privately held
' send-method label and combo box, a flag marking whether those two are set up, a config object, a
' map of controls to saved text, and timing state for a repeating link check. Dispose releases the
' designer component container before handing off to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmWhatsAppSetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base form is disposed even if disposing the component container
        ' throws.
        Try
            ' Components are released only on explicit disposal; the finalizer path, where
            ' disposing is False, skips them.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnGetQr As Button
    Friend WithEvents btnCreateSession As Button
    Friend WithEvents btnNew As Button
    Friend WithEvents txtApiUrl As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtApiKey As TextBox
    Friend WithEvents txtSessionId As TextBox
    Friend WithEvents txtMobileNo As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents lblStatus As Label
    Friend WithEvents picQr As PictureBox
    Friend WithEvents btnPairingCode As Button
    Friend WithEvents btnStatus As Button
    Friend WithEvents txt_Code As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents btnSave As Button
    Friend WithEvents btn_test As Button
    Friend WithEvents btnReconnect As Button
    Friend WithEvents lblConnStatus As Label
    Friend WithEvents lblReadyStatus As Label
    Friend WithEvents lblTotal As Label
    Friend WithEvents lblSuccess As Label
    Friend WithEvents lblFailed As Label
    Friend WithEvents lblLastSend As Label
    Friend WithEvents lblCreatedAt As Label

    ''' <summary>
    ''' Declared without WithEvents, so Handles clauses cannot bind to these; event wiring needs
    ''' AddHandler.
    ''' </summary>
    Private lblSendMethod As Label
    Private cmbSendMethod As ComboBox
    Private _sendMethodControlsInitialized As Boolean

    ''' <summary>
    ''' As a zero-based index, 2 is the third position.
    ''' </summary>
    Private Const LammaMethodIndex As Integer = 2

    Private Const LammaDashboardUrl As String = "https://messaging.example/dashboard/"
    Private Const LinkPollSeconds As Integer = 3
    ''' <summary>
    ''' At a 3-second interval, a 3-minute limit spans 60 intervals.
    ''' </summary>
    Private Const LinkPollMaxMinutes As Integer = 3
    Private _lammaConfig As LammaClient.LammaConfig
    ''' <summary>
    ''' Nothing until a Dictionary is constructed and assigned.
    ''' </summary>
    Private _originalTexts As Dictionary(Of Control, String)
    ''' <summary>
    ''' Holds Date.MinValue until assigned.
    ''' </summary>
    Private _linkPollStartedAt As Date
    Private _linkPollBusy As Boolean
End Class
