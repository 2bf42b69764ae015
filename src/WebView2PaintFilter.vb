Imports System.Reflection
Imports Microsoft.Web.WebView2.WinForms

''' <summary>
''' Under Mono the WebView2 control cannot paint: it answers WM_PAINT with user32's
''' BeginPaint/EndPaint, which Mono does not have, so Mono keeps the paint pending and sends it
''' again for ever. Its paint messages go to the ordinary control painting instead. On Windows
''' nothing is installed.
''' </summary>
Friend Class WebView2PaintFilter
    Implements IMessageFilter

    Private Const WM_PAINT As Integer = &HF
    Private Shared ReadOnly ControlPaint As MethodInfo = GetType(Control).GetMethod("WmPaint", BindingFlags.NonPublic Or BindingFlags.Instance)
    Private Shared _installed As Boolean

    Public Shared Sub Install()
        If _installed OrElse Type.GetType("Mono.Runtime") Is Nothing OrElse ControlPaint Is Nothing Then Return
        _installed = True
        Application.AddMessageFilter(New WebView2PaintFilter())
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg <> WM_PAINT Then Return False
        Dim view = TryCast(Control.FromHandle(m.HWnd), WebView2)
        If view Is Nothing Then Return False
        Dim args As Object() = {m}
        ControlPaint.Invoke(view, args)
        Return True
    End Function
End Class
