' Shows dock content windows inside a DockPanel after making sure the panel has a usable theme.
' ShowDockContent first calls EnsureTheme. EnsureTheme uses IsInvalidDefaultTheme to reject a
' missing theme, the library's DefaultTheme, or any theme from outside the ThemeVS2015 assembly,
' and assigns a VS2015LightTheme when needed. When theming or showing fails, Diagnostics builds a
' text report of the docking assemblies, the current theme type and its assembly. That report is
' appended to the error message box.
Imports System.Reflection
Imports WeifenLuo.WinFormsUI.Docking

Public Module DockingHelper
    ''' <summary>
    ''' A theme counts as valid only if it is non-null, is not DefaultTheme, and comes from the
    ''' ThemeVS2015 assembly. If reading its assembly name throws, it is treated as invalid.
    ''' </summary>
    Private Function IsInvalidDefaultTheme(theme As WeifenLuo.WinFormsUI.Docking.ThemeBase) As Boolean
        If theme Is Nothing Then Return True

        ' Stays empty if GetType fails, so the DefaultTheme match below fails and the assembly
        ' check decides.
        Dim typeName As String = ""
        Try
            typeName = theme.GetType().FullName
        Catch
        End Try

        If String.Equals(typeName, "WeifenLuo.WinFormsUI.Docking.DefaultTheme", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Try
            Dim assemblyName As String = theme.GetType().Assembly.GetName().Name
            If Not String.Equals(assemblyName, "WeifenLuo.WinFormsUI.Docking.ThemeVS2015", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Catch
            Return True
        End Try

        Return False
    End Function

    Public Function EnsureTheme(dp As WeifenLuo.WinFormsUI.Docking.DockPanel) As Boolean
        If dp Is Nothing Then Return False

        ' Returns True at once when the current theme already passes, so a valid theme is never
        ' replaced.
        If Not IsInvalidDefaultTheme(dp.Theme) Then
            Return True
        End If

        Try
            dp.Theme = New WeifenLuo.WinFormsUI.Docking.VS2015LightTheme()

            ' Failures while applying the theme are swallowed, and the result then rests only on
            ' the check below.
            Try
                dp.Theme.ApplyTo(dp)
                dp.Theme.ApplyToToolStripManager()
            Catch
            End Try

            ' Success means the new theme passes the same test. Any exception from creating or
            ' assigning it yields False.
            Return dp.Theme IsNot Nothing AndAlso Not IsInvalidDefaultTheme(dp.Theme)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a multi-line report, or an empty string if any step outside the loaded-assembly scan
    ''' throws. If that scan fails, only the Loaded section is left empty.
    ''' </summary>
    Public Function Diagnostics(dp As WeifenLuo.WinFormsUI.Docking.DockPanel) As String
        Try
            Dim dockAsm As Assembly = GetType(WeifenLuo.WinFormsUI.Docking.DockPanel).Assembly
            Dim dockAsmLine As String = $"{dockAsm.GetName().Name} {dockAsm.GetName().Version.ToString()} @ {dockAsm.Location}"

            Dim themeTypeName As String = "(null)"
            Dim themeAsmLine As String = ""
            If dp IsNot Nothing AndAlso dp.Theme IsNot Nothing Then
                themeTypeName = dp.Theme.GetType().FullName
                Dim themeAsm As Assembly = dp.Theme.GetType().Assembly
                themeAsmLine = $"{themeAsm.GetName().Name} {themeAsm.GetName().Version.ToString()} @ {themeAsm.Location}"
            End If

            Dim loaded As String = ""
            Try
                For Each a In AppDomain.CurrentDomain.GetAssemblies()
                    Dim name As String = a.GetName().Name
                    ' Only assemblies whose names start with the docking library prefix are
                    ' listed, one per line, with version and location.
                    If name IsNot Nothing AndAlso name.StartsWith("WeifenLuo.WinFormsUI", StringComparison.OrdinalIgnoreCase) Then
                        loaded &= vbCrLf & "- " & name & " " & a.GetName().Version.ToString() & " @ " & a.Location
                    End If
                Next
            Catch
            End Try

            Return "DockAsm: " & dockAsmLine & vbCrLf &
                   "Theme: " & themeTypeName & vbCrLf &
                   "ThemeAsm: " & themeAsmLine & vbCrLf &
                   "Loaded:" & loaded
        Catch
            Return ""
        End Try
    End Function

    Public Sub ShowDockContent(dc As WeifenLuo.WinFormsUI.Docking.DockContent, dp As WeifenLuo.WinFormsUI.Docking.DockPanel, Optional state As WeifenLuo.WinFormsUI.Docking.DockState = WeifenLuo.WinFormsUI.Docking.DockState.Document)
        If dc Is Nothing Then Return
        If dp Is Nothing Then
            MessageBox.Show("تعذر العثور على مساحة العرض الداخلية.", "Docking", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Not EnsureTheme(dp) Then
            MessageBox.Show("تعذر تهيئة نمط العرض الداخلي." & vbCrLf & Diagnostics(dp), "Docking", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Try
            ' Content already on this panel and not hidden is only brought forward, not shown
            ' again.
            If dc.DockPanel Is dp AndAlso Not dc.IsHidden Then
                dc.Activate()
                dc.Focus()
                Return
            End If

            ' Timed under the Dock category, with a label that includes the content type name and
            ' the current document count.
            Using OpenPerfTrace.StepTimer("Dock", "Show " & dc.GetType().Name & " (docs open: " & dp.DocumentsCount.ToString() & ")")
                ' In Document state with an active document, the content is shown in the active
                ' document pane, positioned relative to the active document. Otherwise it is shown
                ' on the panel in the requested state.
                If state = WeifenLuo.WinFormsUI.Docking.DockState.Document AndAlso dp.ActiveDocumentPane IsNot Nothing AndAlso dp.ActiveDocument IsNot Nothing Then
                    dc.Show(dp.ActiveDocumentPane, dp.ActiveDocument)
                Else
                    dc.Show(dp, state)
                End If
            End Using

            Using OpenPerfTrace.StepTimer("Dock", "Activate + Focus " & dc.GetType().Name)
                dc.Activate()
                dc.Focus()
            End Using
        Catch ex As Exception
            ' Any exception from showing or activating is reported together with the diagnostics
            ' text instead of propagating.
            MessageBox.Show(ex.Message & vbCrLf & Diagnostics(dp), "Docking", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Module
