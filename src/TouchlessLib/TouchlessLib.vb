' Provides a camera manager that exposes a camera list and a current camera. Disposal does no work
' in either class.
Namespace TouchlessLib
Public Class TouchlessMgr : Implements IDisposable
    ''' <summary>
    ''' List of all availible cameras
    ''' </summary>
    Public Property Cameras As New List(Of Camera)
    ''' <summary>
    ''' Currently active camera.
    ''' </summary>
    Public Property CurrentCamera As New Camera

    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub
End Class

Public Class Camera : Implements IDisposable
    Public Function GetCurrentImage() As System.Drawing.Image
        ' Always returns Nothing, so callers must handle a missing image.
        Return Nothing

    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public Overrides Function ToString() As String
        Return "Camera"
    End Function
End Class
End Namespace
