''' <summary>
''' Defines plain data holders with no behavior of their own: an employee record with personal, job,
''' program-user, seller and access-scope fields, plus permission definitions, screen definitions
''' and security roles. The employee record nests lists of relatives and salary entries, and it
''' carries a RoleID and RoleName beside the separate SecurityRoleInfo shape. Every string property
''' starts as an empty string and every list is created at construction, so a fresh instance never
''' holds Nothing in them. No call order is needed, since values are only set and read through
''' auto-implemented properties.
''' </summary>
Public Class EmployeeInfo
    Public Property EmployeeID As Integer
    Public Property RegistrationID As Integer
    Public Property EmployeeCode As String = ""
    Public Property FullName As String = ""
    Public Property JobTitle As String = ""
    Public Property Qualification As String = ""
    Public Property NationalId As String = ""
    Public Property MobileNo As String = ""
    Public Property PhoneNo As String = ""
    Public Property EmailAddress As String = ""
    Public Property AddressLine As String = ""
    ''' <summary>
    ''' Nullable, so a missing birth or hire date stays distinct from the default date value.
    ''' </summary>
    Public Property BirthDate As Nullable(Of Date)
    Public Property Gender As String = ""
    Public Property MaritalStatus As String = ""
    Public Property HireDate As Nullable(Of Date)
    Public Property WorkType As String = ""
    Public Property ShiftName As String = ""
    Public Property Notes As String = ""
    Public Property IsProgramUser As Boolean
    Public Property ProgramUserID As String = ""
    Public Property ProgramUserType As String = ""
    Public Property IsDeliveryRepresentative As Boolean
    Public Property IsSeller As Boolean
    Public Property SellerCommissionPer As Decimal
    Public Property SellerFixedCommission As Nullable(Of Decimal)
    ''' <summary>
    ''' New employees count as active until this is cleared.
    ''' </summary>
    Public Property IsActive As Boolean = True
    Public Property IsDeleted As Boolean
    Public Property MaxDiscountPercent As Decimal
    Public Property BiometricCode As String = ""
    Public Property LinkedCustomerID As Integer
    Public Property RoleID As Integer
    Public Property RoleName As String = ""
    ''' <summary>
    ''' Each instance gets its own list, so callers can add keys or IDs without a null check.
    ''' </summary>
    Public Property PermissionKeys As New List(Of String)
    Public Property AllowedWarehouseIds As New List(Of Integer)
    Public Property AllowedPosPointIds As New List(Of Integer)
    Public Property AllowedSafeIds As New List(Of Integer)
    Public Property Relatives As New List(Of EmployeeRelativeInfo)
    Public Property SalaryHistory As New List(Of EmployeeSalaryInfo)
End Class

Public Class EmployeePermissionDefinition
    Public Property GroupName As String = ""
    Public Property KeyName As String = ""
    Public Property DisplayText As String = ""
End Class
Public Class EmployeeScreenDefinition
    Public Property ScreenKey As String = ""
    Public Property DisplayText As String = ""
    Public Property MenuItemName As String = ""
End Class
Public Class SecurityRoleInfo
    Public Property RoleID As Integer
    Public Property RoleName As String = ""
    Public Property Notes As String = ""
    ''' <summary>
    ''' New roles count as active until this is cleared.
    ''' </summary>
    Public Property IsActive As Boolean = True
    Public Property AllowedScreenKeys As New List(Of String)
End Class
