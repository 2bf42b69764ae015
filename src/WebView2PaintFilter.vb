Imports System.Reflection
Imports Microsoft.Web.WebView2.WinForms

''' <summary>
''' Under Mono the WebView2 control cannot paint: it answers WM_PAINT with user32's
''' BeginPaint/EndPaint, which Mono does not have, so Mono keeps the paint pending and sends it
''' again for ever. Its paint messages go to the ordinary control painting instead: the queued
''' ones through this filter, and the ones Mono sends straight to the control through the
''' control's window target. Mono does that when a form is disabled or enabled around a dialog
''' (it refreshes the form's visible controls), so each painted form's web views get that target
''' as the form's Enabled changes. On Windows nothing is installed.
''' </summary>
Friend Class WebView2PaintFilter
    Implements IMessageFilter

    Private Const WM_PAINT As Integer = &HF
    Private Shared ReadOnly ControlPaint As MethodInfo = GetType(Control).GetMethod("WmPaint", BindingFlags.NonPublic Or BindingFlags.Instance)
    Private Shared ReadOnly WatchedForms As New HashSet(Of Form)
    Private Shared _installed As Boolean

    Public Shared Sub Install()
        If _installed OrElse Type.GetType("Mono.Runtime") Is Nothing OrElse ControlPaint Is Nothing Then Return
        _installed = True
        Application.AddMessageFilter(New WebView2PaintFilter())
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg <> WM_PAINT Then Return False
        Dim target = Control.FromHandle(m.HWnd)
        Dim paintedForm = TryCast(target, Form)
        If paintedForm IsNot Nothing AndAlso WatchedForms.Add(paintedForm) Then
            AddHandler paintedForm.EnabledChanged, Sub() TargetViews(paintedForm)
            AddHandler paintedForm.Disposed, Sub() WatchedForms.Remove(paintedForm)
        End If
        Dim view = TryCast(target, WebView2)
        If view Is Nothing Then Return False
        Paint(view, m)
        Return True
    End Function

    Private Shared Sub Paint(view As Control, ByRef m As Message)
        Dim args As Object() = {m}
        ControlPaint.Invoke(view, args)
    End Sub

    Private Shared Sub TargetViews(parent As Control)
        For Each child As Control In parent.Controls
            If TypeOf child Is WebView2 AndAlso TypeOf child.WindowTarget IsNot PaintTarget Then
                child.WindowTarget = New PaintTarget(child, child.WindowTarget)
            End If
            TargetViews(child)
        Next
    End Sub

    ''' <summary>The web view's own window target, with its paint messages painted as any control's.</summary>
    Private Class PaintTarget
        Implements IWindowTarget

        Private ReadOnly _view As Control
        Private ReadOnly _inner As IWindowTarget

        Public Sub New(view As Control, inner As IWindowTarget)
            _view = view
            _inner = inner
        End Sub

        Public Sub OnHandleChange(newHandle As IntPtr) Implements IWindowTarget.OnHandleChange
            _inner.OnHandleChange(newHandle)
        End Sub

        Public Sub OnMessage(ByRef m As Message) Implements IWindowTarget.OnMessage
            If m.Msg = WM_PAINT Then
                Paint(_view, m)
            Else
                _inner.OnMessage(m)
            End If
        End Sub
    End Class
End Class
