' Data holder for one relative of an employee, linked by EmployeeID. BirthDate is nullable, so an
' unknown date stays Nothing.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.ApplicationServices

Public Class EmployeeRelativeInfo
    Public Property RelativeID As Integer
    Public Property EmployeeID As Integer
    Public Property RelativeName As String = ""
    Public Property Relationship As String = "" ' الصلة/العلاقة
    Public Property Gender As String = ""
    Public Property BirthDate As Date?
    Public Property IsWorking As Boolean

End Class
