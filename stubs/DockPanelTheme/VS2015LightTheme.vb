' Stand-in for VS2015LightTheme of the DockPanelSuite.ThemeVS2015 package, which is not served.
' It takes over the factories, colours and painting of the library's own built-in theme, so
' docked content shows with plain tabs.
Imports System.Reflection

Namespace WeifenLuo.WinFormsUI.Docking
    Public Class VS2015LightTheme
        Inherits ThemeBase

        Public Sub New()
            Dim builtInType As Type = GetType(DockPanel).Assembly.GetType("WeifenLuo.WinFormsUI.Docking.DefaultTheme")
            Dim builtIn As ThemeBase = CType(Activator.CreateInstance(builtInType, True), ThemeBase)
            For Each factory As PropertyInfo In GetType(DockPanelExtender).GetProperties()
                If factory.CanWrite Then factory.SetValue(Me.Extender, factory.GetValue(builtIn.Extender))
            Next
            Me.ColorPalette = builtIn.ColorPalette
            Me.ImageService = builtIn.ImageService
            Me.PaintingService = builtIn.PaintingService
            Me.Skin = builtIn.Skin
        End Sub
    End Class
End Namespace
