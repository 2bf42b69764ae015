''' <summary>
''' Shows a fixed confirmation dialog with an invoice count and a total amount formatted to two
''' decimals. It reports the user's choice only through DialogResult: the save button yields OK and
''' the cancel button Cancel. Enter and Escape are mapped to those buttons through AcceptButton and
''' CancelButton. Controls sit at absolute positions in a fixed 430 by 220 client area rather than
''' in a layout panel, so longer text or larger fonts mean adjusting the coordinates by hand. The
''' title label is docked to the top at 48 pixels tall, and the info label starts at y 70 below it.
''' </summary>
Public Class frmSuspendedBulkSaveDialog
    Inherits Form

    Public Sub New(invoiceCount As Integer, totalAmount As Decimal)
        Me.Text = "تأكيد حفظ الفواتير"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ClientSize = New Size(430, 220)

        Dim titleLabel As New Label() With {
            .Dock = DockStyle.Top,
            .Height = 48,
            .BackColor = Color.DarkSlateGray,
            .ForeColor = Color.White,
            .Font = New Font("Tahoma", 12, FontStyle.Bold),
            .Text = "تأكيد حفظ الفواتير المعلقة",
            .TextAlign = ContentAlignment.MiddleCenter
        }

        Dim infoLabel As New Label() With {
            .Location = New Point(25, 70),
            .Size = New Size(380, 70),
            .Font = New Font("Tahoma", 11, FontStyle.Bold),
            .Text = "عدد الفواتير: " & invoiceCount.ToString() & Environment.NewLine & "إجمالي القيمة: " & totalAmount.ToString("0.00"),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        Dim saveButton As New Button() With {
            .DialogResult = DialogResult.OK,
            .Text = "حفظ",
            .BackColor = Color.Goldenrod,
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tahoma", 10, FontStyle.Bold),
            .Location = New Point(225, 160),
            .Size = New Size(90, 35)
        }

        Dim cancelButton As New Button() With {
            .DialogResult = DialogResult.Cancel,
            .Text = "إلغاء",
            .BackColor = Color.DimGray,
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tahoma", 10, FontStyle.Bold),
            .Location = New Point(115, 160),
            .Size = New Size(90, 35)
        }

        Me.Controls.Add(infoLabel)
        Me.Controls.Add(saveButton)
        Me.Controls.Add(cancelButton)
        Me.Controls.Add(titleLabel)

        Me.AcceptButton = saveButton
        Me.CancelButton = cancelButton
    End Sub

End Class
