' Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine), which is not
' to be had here. Crystal is a report renderer: this plain stand-in only holds what the program's
' report code sets and reads (the tables and their database logon, the subreports, the printer
' name) so that frmReport and rptOverall run. It reads no .rpt file, renders nothing and cannot
' print.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports CrystalDecisions.Shared

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property Subreports As New Collection(Of ReportDocument)()
        Public ReadOnly Property PrintOptions As New PrintOptions()
        Public ReadOnly Property ReportDefinition As New ReportDefinition()
        Public ReadOnly Property DataDefinition As New DataDefinition()

        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            Throw New NotSupportedException("Crystal Reports is not available here: the report cannot be printed.")
        End Sub

        Public Sub Close()
            ' Nothing was loaded from a report file, so there is nothing to release.
        End Sub
    End Class

    ''' <summary>Base of the generated report classes; they name their embedded report file.</summary>
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables()
    End Class

    Public Class Tables
        Inherits Collection(Of Table)
    End Class

    Public Class Table
        Private _logOnInfo As New TableLogOnInfo()

        ''' <summary>Where the table is read from, e.g. "Shop.dbo.[Items]".</summary>
        Public Property Location As String = ""

        Public ReadOnly Property LogOnInfo As TableLogOnInfo
            Get
                Return _logOnInfo
            End Get
        End Property

        Public Sub ApplyLogOnInfo(logOnInfo As TableLogOnInfo)
            _logOnInfo = logOnInfo
        End Sub
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New Collection(Of Section)()
    End Class

    Public Class Section
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New Collection(Of IParameterField)()
    End Class

End Namespace
