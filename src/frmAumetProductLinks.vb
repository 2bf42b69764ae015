''' <summary>
''' Builds a right-to-left form sized to the primary screen and adds one AumetProductLinkPanel as
''' its only child control.
''' </summary>
Public Class frmAumetProductLinks
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "ربط الأصناف بأوميت"
        Me.Font = New Drawing.Font("Tahoma", 9)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Dim wa = Screen.PrimaryScreen.WorkingArea
        ' Caps the size at 1300x800 and keeps it 20 pixels inside the working area, so a 1366x728
        ' working area gives 1300x708.
        Me.Size = New Drawing.Size(Math.Min(1300, wa.Width - 20), Math.Min(800, wa.Height - 20))

        Dim panel As New AumetProductLinkPanel()
        Me.Controls.Add(panel)
    End Sub

End Class
