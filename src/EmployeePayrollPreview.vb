''' <summary>
''' Holds one employee's identifiers next to a linked customer's identifiers and a debt amount, with
''' the text fields starting empty rather than Nothing.
''' </summary>
Public Class EmployeePayrollPreview
    Public Property EmployeeId As Integer
    Public Property EmployeeCode As String = ""
    Public Property EmployeeName As String = ""
    Public Property CustomerId As Integer
    Public Property CustomerCode As String = ""
    Public Property CustomerName As String = ""
    Public Property DebtAmount As Decimal
End Class
