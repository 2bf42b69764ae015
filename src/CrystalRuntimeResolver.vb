Option Strict On
Option Explicit On

Imports System.IO
Imports System.Reflection

''' <summary>
''' Run early in startup: moves locally copied Crystal files out of the program
''' folder into a "CrystalReports-not-used" subfolder when a Crystal runtime is
''' installed in the GAC but not version 13.0.4000.0, and installs an assembly
''' resolver that retries CrystalDecisions.* with the other known versions.
''' </summary>
Friend Module CrystalRuntimeResolver

    Private Const CrystalPublicKeyToken As String = "692fbea5521e1304"

    ' Newest first; the resolver walks this list top-down.
    Private ReadOnly KnownVersions() As String = {"13.0.4000.0", "13.0.3500.0", "13.0.2000.0"}

    Private Const UnusedFolderName As String = "CrystalReports-not-used"

    Private _installed As Boolean
    <ThreadStatic> Private _resolving As Boolean

    Public Sub Install()
        ' Repeat calls return here, so the handler is never added twice.
        If _installed Then Exit Sub
        _installed = True

        Try
            ' The files are moved before the resolver is hooked up; a failure here is only logged,
            ' and the handler is still added.
            Dim move = MoveAsideLocalCrystalFiles(AppDomain.CurrentDomain.BaseDirectory, GetGacRoot())
            If move <> "" Then WriteNote(move)
        Catch ex As Exception
            WriteNote("Crystal: could not check the program folder: " & ex.Message)
        End Try

        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAssemblyResolve
    End Sub

    Private Function GetGacRoot() As String
        Return Path.Combine(Path.Combine(Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Microsoft.NET"), "assembly"), "GAC_MSIL")
    End Function

    Private Function GetLegacyGacRoot() As String
        Return Path.Combine(Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.Windows), "assembly"), "GAC_MSIL")
    End Function

    Friend Function GetInstalledCrystalVersions(gacRoot As String) As List(Of String)
        ' Probe the chosen root first; if it's the .NET 4 GAC root, also probe the
        ' legacy root.
        Dim roots As New List(Of String) From {gacRoot}
        ' The legacy root is probed only for the default root, so a caller passing another root
        ' checks that root alone.
        If String.Equals(gacRoot, GetGacRoot(), StringComparison.OrdinalIgnoreCase) Then
            roots.Add(GetLegacyGacRoot())
        End If

        Dim installed As New List(Of String)
        For Each ver In KnownVersions
            For Each root In roots
                Dim dir As String = Path.Combine(root, "CrystalDecisions.CrystalReports.Engine")
                ' .NET 4 GAC entry: <v4.0_X__token>; legacy GAC entry: <X__token>.
                If Directory.Exists(Path.Combine(dir, "v4.0_" & ver & "__" & CrystalPublicKeyToken)) OrElse
                   Directory.Exists(Path.Combine(dir, ver & "__" & CrystalPublicKeyToken)) Then
                    installed.Add(ver)
                    ' This leaves only the root loop, so each version is listed at most once.
                    Exit For   ' matched in this root; skip the legacy probe
                End If
            Next
        Next
        Return installed
    End Function

    ''' <summary>
    ''' Moves CrystalDecisions*.dll files from the program folder into the
    ''' CrystalReports-not-used subfolder when a Crystal runtime is installed in the
    ''' GAC but not version 13.0.4000.0. Returns a note for the log, or "" when
    ''' nothing was done.
    ''' </summary>
    Friend Function MoveAsideLocalCrystalFiles(baseDir As String, gacRoot As String) As String
        Dim installed As List(Of String) = GetInstalledCrystalVersions(gacRoot)
        ' With no runtime in the GAC, the local copies are the only ones available, so they stay.
        If installed.Count = 0 Then Return ""
        If installed.Contains("13.0.4000.0") Then Return ""

        Dim toMove = Directory.GetFiles(baseDir, "CrystalDecisions*.dll")

        If toMove.Length = 0 Then Return ""

        Dim unusedDir As String = Path.Combine(baseDir, UnusedFolderName)
        Directory.CreateDirectory(unusedDir)

        Dim moved As Integer = 0
        For Each src In toMove
            Dim dst As String = Path.Combine(unusedDir, Path.GetFileName(src))
            Try
                ' Replaces a copy moved on an earlier run. A file that cannot be moved is skipped
                ' and left out of the count, which gives a note such as "moved 2 of 3".
                If File.Exists(dst) Then File.Delete(dst)
                File.Move(src, dst)
                moved += 1
            Catch
            End Try
        Next

        Return "Crystal: installed runtime " & String.Join(", ", installed) & "; moved " & moved & " of " & toMove.Length &
               " Crystal files from the program folder to " & UnusedFolderName & "."
    End Function

    Private Function OnAssemblyResolve(sender As Object, args As ResolveEventArgs) As Assembly
        ' The flag is per thread, so resolves on other threads are not blocked.
        If _resolving Then Return Nothing

        Dim asmName As AssemblyName
        Try
            asmName = New AssemblyName(args.Name)
        Catch
            Return Nothing
        End Try

        ' Non-Crystal names return Nothing so that normal probing handles them.
        If asmName.Name Is Nothing OrElse
           Not asmName.Name.StartsWith("CrystalDecisions.", StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If

        ' Reentrance guard: during fallback retries this thread must not run the
        ' resolver again, otherwise a failed retry loops into the same branch.
        _resolving = True
        Try
            Dim requested As String = If(asmName.Version Is Nothing, "", asmName.Version.ToString())
            For Each ver In KnownVersions
                ' The requested version is skipped because the default load has already failed for
                ' it.
                If String.Equals(ver, requested, StringComparison.Ordinal) Then Continue For

                Try
                    ' The first version that loads wins, so the newest installed version is used.
                    Return Assembly.Load(asmName.Name & ", Version=" & ver &
                                         ", Culture=neutral, PublicKeyToken=" & CrystalPublicKeyToken)
                Catch
                End Try
            Next

            Return Nothing
        Finally
            _resolving = False
        End Try
    End Function

    Private Sub WriteNote(text As String)
        ' Logging errors are swallowed so that startup never fails because of the log.
        Try
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrystalRuntime.log"),
                               DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & text & Environment.NewLine,
                               System.Text.Encoding.UTF8)
        Catch
        End Try
    End Sub
End Module
