''' <summary>
''' Shows how an employee's gross pay settles their debt, computing net as gross minus debt, or the
''' shortfall in red when debt exceeds gross, and enables confirmation only when the full-settlement
''' validation returns no error.
''' </summary>
Public Class frmSalarySettlement
    Public Sub New(preview As EmployeePayrollPreview,
                   grossAmount As Decimal)
        InitializeComponent()

        lblEmployeeValue.Text = preview.EmployeeName
        lblCustomerValue.Text = If(preview.CustomerId > 0,
                                   preview.CustomerCode & " - " & preview.CustomerName,
                                   "بدون حساب عميل مرتبط")

        lblGrossValue.Text = grossAmount.ToString("N2")
        lblDebtValue.Text = preview.DebtAmount.ToString("N2")
        lblNetValue.Text = (grossAmount - preview.DebtAmount).ToString("N2")

        ' Example: gross 1,000 and debt 1,200 show 200 here instead of -200.
        If preview.DebtAmount > grossAmount Then
            lblNetCaption.Text = "الفرق المطلوب سداده أولًا"
            lblNetValue.Text = (preview.DebtAmount - grossAmount).ToString("N2")
            lblNetValue.ForeColor = Color.Firebrick
        End If

        ' The debt is passed as both the amount owed and the amount settled, so only paying off
        ' the whole debt is validated.
        Dim settlementError = FinanceMovementHelper.ValidateFullPayrollDebtSettlement(
                grossAmount,
                preview.DebtAmount,
                preview.DebtAmount)

        ' An empty message means the settlement is valid; any other message replaces the hint.
        btnConfirm.Enabled = settlementError = ""
        lblHint.Text = If(settlementError = "",
                          "تُسدد المديونية كاملة من المستحق، ويُسجل السداد في كشف الموظف وكشف العميل. الخزنة تتحمل المبلغ المستلم فقط.",
                          settlementError)

        If settlementError <> "" Then lblHint.ForeColor = Color.Firebrick
    End Sub
End Class
