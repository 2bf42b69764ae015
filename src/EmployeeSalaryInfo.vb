''' <summary>
''' Data holder for one salary record of an employee, linked by EmployeeID. It holds basic and
''' variable pay, employee and company insurance shares, tax, overtime rate and notes, and ApplyDate
''' may be Nothing.
''' </summary>
Public Class EmployeeSalaryInfo
    Public Property SalaryID As Integer
    Public Property EmployeeID As Integer
    Public Property ApplyDate As Date?
    Public Property SalaryType As String = ""
    Public Property BasicSalary As Decimal
    Public Property VariableSalary As Decimal
    Public Property TaxExemption As Decimal
    Public Property EmployeeInsuranceBasic As Decimal
    Public Property CompanyInsuranceBasic As Decimal
    Public Property EmployeeInsuranceVariable As Decimal
    Public Property CompanyInsuranceVariable As Decimal
    Public Property OvertimeRate As Decimal
    Public Property TaxAmount As Decimal
    Public Property InsuranceDeduction As Decimal
    Public Property Notes As String = ""
End Class
