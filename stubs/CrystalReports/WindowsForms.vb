' Stand-in for the Crystal Reports viewer control (CrystalDecisions.Windows.Forms), which is not
' to be had here. It cannot render a report: it keeps the report it is given and shows which
' report that is.
Imports System.Drawing
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl

        Private _reportSource As Object

        Public Property ActiveViewIndex As Integer
        Public Property ReuseParameterValuesOnRefresh As Boolean
        Public Property ShowPrintButton As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType

        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(value As Object)
                _reportSource = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _reportSource Is Nothing Then Return
            Dim report = TryCast(_reportSource, ReportClass)
            Dim name As String = If(report IsNot Nothing, report.ResourceName, _reportSource.GetType().Name)
            TextRenderer.DrawText(e.Graphics, name & " — Crystal Reports is not available to render it.", Font, ClientRectangle, ForeColor,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        End Sub
    End Class

End Namespace
