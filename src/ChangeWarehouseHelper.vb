' Switches the application between location databases and lists the locations the signed-in
' employee may switch to. On first use it reads two override arguments from the process command
' line and caches them. ApplyLocationOverride then uses the cached server to repoint connection
' strings. GetSwitchablePlaces builds the switch list from dbo.Warehouses after
' EnsureWarehouseLocations has filled LocationWarehouseID and IsHeadOffice. TestPlace probes a
' candidate server. RestartOnPlace closes the data forms and relaunches the exe with the same two
' arguments, which the new process reads back through LoadArgs.
Imports System.Data.SqlClient

''' <summary>
''' "Change Warehouse / Switch Location" support.
'''
''' A location switch restarts the application pointed directly at the
''' other database:
'''   - "--location-server=" + the target's ServerAddress overrides the SQL
'''     server at startup (ApplyLocationOverride),
'''   - "--location-name=" carries the target's name (ActiveLocationName).
''' </summary>
Public Module ChangeWarehouseHelper

    ''' <summary>
    ''' Both prefixes are matched case-insensitively. RestartOnPlace wraps each argument in quotes,
    ''' so a value containing spaces stays one argument.
    ''' </summary>
    Private Const ServerArg As String = "--location-server="
    Private Const NameArg As String = "--location-name="

    ''' <summary>
    ''' The cache is filled once per process. An empty _server means the process was started without
    ''' a location switch.
    ''' </summary>
    Private _loaded As Boolean
    Private _server As String = ""
    Private _name As String = ""

    ''' <summary>
    ''' Scans every argument, including the exe path, which never matches. If a prefix appears
    ''' twice, the later value wins. For example, "--location-server= SRV2 " gives "SRV2".
    ''' </summary>
    Private Sub LoadArgs()
        If _loaded Then Return
        For Each arg As String In Environment.GetCommandLineArgs()
            If arg.StartsWith(ServerArg, StringComparison.OrdinalIgnoreCase) Then
                _server = arg.Substring(ServerArg.Length).Trim()
            End If
            If arg.StartsWith(NameArg, StringComparison.OrdinalIgnoreCase) Then
                _name = arg.Substring(NameArg.Length).Trim()
            End If
        Next
        _loaded = True
    End Sub

    Public ReadOnly Property ActiveLocationName As String
        Get
            LoadArgs()
            ' A name is reported only together with a server override, so a name argument on its
            ' own yields "".
            Return If(_server = "", "", _name)
        End Get
    End Property

    Public ReadOnly Property IsSwitchedLocation As Boolean
        Get
            LoadArgs()
            Return _server <> ""
        End Get
    End Property

    Public Function ApplyLocationOverride(connectionString As String) As String
        LoadArgs()
        ' Without an override, or for a blank string, the input is returned unchanged.
        If _server = "" OrElse String.IsNullOrWhiteSpace(connectionString) Then Return connectionString
        Try
            ' A string the builder cannot parse lands in the Catch and is returned as given. It
            ' then still targets its original server.
            Dim b As New SqlConnectionStringBuilder(connectionString)
            b.DataSource = _server
            b.TrustServerCertificate = True
            ' The timeout is raised to at least 15 seconds: 5 becomes 15, while 30 is kept.
            If b.ConnectTimeout < 15 Then b.ConnectTimeout = 15
            Return b.ConnectionString
        Catch
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' One row of the switch list. IsCurrent marks the location the database currently treats as
    ''' its own.
    ''' </summary>
    Public Class SwitchablePlace
        Public Property WarehouseID As Integer
        Public Property Name As String = ""
        Public Property ServerAddress As String = ""
        Public Property IsCurrent As Boolean
        Public Property IsOnline As Boolean
    End Class

    ''' <summary>
    ''' Active location warehouses, head office first, respecting
    ''' warehouse-level access; the current location is always included
    ''' (as the "home" choice) even at no-access.
    ''' </summary>
    Public Function GetSwitchablePlaces(connectionString As String) As List(Of SwitchablePlace)
        ' Runs first so that head office and location IDs are populated before the queries below
        ' rely on them.
        EnsureWarehouseLocations(connectionString)
        Dim result As New List(Of SwitchablePlace)
        Dim allowed As New HashSet(Of Integer)
        Dim isAdmin = False
        Dim currentLocationId = 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' With no session employee, allowed stays empty and isAdmin stays False. Every
            ' location is then permitted.
            If SessionEmployeeId > 0 Then
                Using cmd As New SqlCommand("SELECT ISNULL(AllowedWarehouseIds, N''), ISNULL(ProgramUserType, N'') FROM dbo.Employee WHERE EmployeeID = @ID", cn)
                    cmd.Parameters.AddWithValue("@ID", SessionEmployeeId)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            ' AllowedWarehouseIds is a comma list. Non-numeric and non-positive
                            ' entries are dropped, so "3, x,0,7" gives {3,7}.
                            For Each p In rd.GetString(0).Split(","c)
                                Dim id As Integer
                                If Integer.TryParse(p.Trim(), id) AndAlso id > 0 Then allowed.Add(id)
                            Next
                            isAdmin = String.Equals(rd.GetString(1).Trim(), "Admin", StringComparison.OrdinalIgnoreCase)
                        End If
                    End Using
                End Using
            End If
            ' The current location is the lowest location ID among active Internal warehouses. It
            ' is 0 when there are none, and then no row is marked current.
            Using cmd As New SqlCommand("SELECT ISNULL(MIN(ISNULL(LocationWarehouseID, WarehouseID)), 0) FROM dbo.Warehouses WHERE IsActive = 1 AND WarehouseScope = @Internal", cn)
                cmd.Parameters.AddWithValue("@Internal", "Internal")
                currentLocationId = Convert.ToInt32(cmd.ExecuteScalar())
            End Using

            ' Groups active warehouses under their location. A warehouse with NULL
            ' LocationWarehouseID counts as its own location.
            Dim byLocation As New Dictionary(Of Integer, List(Of Integer))
            Using cmd As New SqlCommand("SELECT WarehouseID, ISNULL(LocationWarehouseID, WarehouseID) FROM dbo.Warehouses WHERE IsActive = 1", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim locId = rd.GetInt32(1)
                        If Not byLocation.ContainsKey(locId) Then byLocation(locId) = New List(Of Integer)()
                        byLocation(locId).Add(rd.GetInt32(0))
                    End While
                End Using
            End Using

            ' Only location root rows are listed. A NULL LocationWarehouseID never equals
            ' WarehouseID, so such rows are left out. Head office comes first, then rows in ID
            ' order.
            Using cmd As New SqlCommand("SELECT WarehouseID, WarehouseName, ISNULL(ServerAddress, N'') FROM dbo.Warehouses WHERE IsActive = 1 AND LocationWarehouseID = WarehouseID ORDER BY IsHeadOffice DESC, WarehouseID", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim warehouseId = rd.GetInt32(0)
                        Dim permitted As Boolean
                        ' Admins, and users with an empty allowed list, see every location.
                        ' Otherwise a location is permitted when any of its member warehouses is
                        ' allowed. For example, location 5 = {5,8} with allowed {8} is permitted.
                        If Not isAdmin AndAlso allowed.Count > 0 Then
                            permitted = If(byLocation.ContainsKey(warehouseId),
                                byLocation(warehouseId).Any(Function(w) allowed.Contains(w)), False)
                        Else
                            permitted = True
                        End If

                        ' The location we are switched into must always stay
                        ' switch-BACK-able, even with no warehouse access at all.
                        If Not permitted AndAlso warehouseId <> currentLocationId Then Continue While

                        result.Add(New SwitchablePlace() With {
                            .WarehouseID = warehouseId,
                            .Name = rd.GetString(1).Trim(),
                            .ServerAddress = rd.GetString(2).Trim(),
                            .IsCurrent = (warehouseId = currentLocationId)})
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Quick connectivity probe to a location database (short timeout,
    ''' no pooling).</summary>
    Public Function TestPlace(connectionString As String, serverAddress As String) As Boolean
        ' A blank address fails without trying to connect. Pooling is off and the timeout is 4
        ' seconds, so each probe opens a fresh connection and fails fast. The COUNT query also
        ' requires dbo.Warehouses to exist on that server. Any exception yields False.
        If String.IsNullOrWhiteSpace(serverAddress) Then Return False
        Try
            Dim b As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString))
            b.DataSource = serverAddress.Trim()
            b.ConnectTimeout = 4
            b.TrustServerCertificate = True
            b.Pooling = False
            Using cn As New SqlConnection(b.ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Warehouses", cn)
                    cmd.ExecuteScalar()
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The switch itself: close every open data form (POS / Purchase Entry
    ''' first), then start a fresh copy of this exe pointed at the target
    ''' location, and let this process exit. With goHome or place = Nothing
    ''' the new copy starts without location arguments.
    ''' </summary>
    Public Function RestartOnPlace(place As SwitchablePlace, goHome As Boolean) As Boolean
        ' ToArray takes a snapshot because closing forms changes OpenForms. POS and Purchase Entry
        ' sort to 0, so they close before the other forms.
        For Each frm In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form) _
                             .Where(Function(f) Not TypeOf f Is frmMainMenu AndAlso
                                                Not TypeOf f Is frmLogin AndAlso
                                                Not TypeOf f Is frmChangeWarehouse) _
                             .OrderBy(Function(f) If(TypeOf f Is frmPOS OrElse TypeOf f Is frmPurchaseEntry, 0, 1)) _
                             .ToArray()
            ' A form disposed by an earlier Close in this loop is skipped.
            If frm.IsDisposed Then Continue For
            frm.Close()
            ' A form still visible after Close has refused to close. The switch stops and returns
            ' False, and forms already closed stay closed.
            If Not frm.IsDisposed AndAlso frm.Visible Then Return False
        Next

        Dim args As String = ""
        If Not goHome AndAlso place IsNot Nothing Then
            args = """" & ServerArg & If(place.ServerAddress, "").Replace("""", "") & """ """ & NameArg & If(place.Name, "").Replace("""", "") & """"
        End If

        ' With empty args the new copy finds no override, which is how goHome returns to the
        ' default server.
        Process.Start(New ProcessStartInfo(Windows.Forms.Application.ExecutablePath, args) With {
            .WorkingDirectory = Windows.Forms.Application.StartupPath,
            .UseShellExecute = False})
        ' Ends this process right after the new copy is launched.
        Environment.Exit(0)
        Return True
    End Function

End Module
