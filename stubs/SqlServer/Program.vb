' SQL Server stand-in.
'
' SQL Server cannot be had on this machine, so this small program stands in for it: it listens on
' loopback, speaks TDS 7.4 (with MARS/SMP) to Mono's System.Data.SqlClient, answers SSRP on UDP 1434
' so named-instance data sources such as .\SQLEXPRESS resolve to it, and runs the program's T-SQL by
' rewriting it for SQLite (one SQLite file per database, in the data folder). It is a test and
' development aid only; it is not part of the shipped program.
'
'   dotnet stubs/SqlServer/bin/Release/net10.0/SqlServerStandIn.dll --data <dir> [--port 1433] [--ssrp-port 1434]
'
' Layout: Program (start, SSRP), TdsConnection (packets, PRELOGIN/LOGIN7, SMP), Session (requests,
' transactions, results), RowChanges (undo log, trigger rows), Triggers (AFTER triggers),
' Interpreter (batches, control flow, variables), Rewriter (T-SQL -> SQLite, expression typing),
' Ddl (CREATE/ALTER/DROP), Catalog (per-database metadata, sys views), SqlFunctions (T-SQL
' functions registered in SQLite), ServerCommands (databases, backup, logins), Tds (wire
' encoding), SqlType, Values, Lexer.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Public DataDir As String = "data"
    Public Port As Integer = 1433
    Public SsrpPort As Integer = 1434
    Public ReadOnly ServerName As String = Environment.MachineName.ToUpperInvariant()
    Public Verbose As Boolean

    Function Main(args As String()) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        For i = 0 To args.Length - 1
            Dim a = args(i).ToLowerInvariant()
            Dim nextArg = If(i + 1 < args.Length, args(i + 1), "")
            Select Case a
                Case "--data" : DataDir = nextArg : i += 1
                Case "--port" : Port = CInt(nextArg) : i += 1
                Case "--address" : ListenAddress = IPAddress.Parse(nextArg) : i += 1
                Case "--ssrp-port" : SsrpPort = CInt(nextArg) : i += 1
                Case "--verbose", "-v" : Verbose = True
                Case "--help", "-h"
                    Console.WriteLine("SqlServerStandIn --data <dir> [--address 127.0.0.1] [--port 1433] [--ssrp-port 1434|0] [--verbose]")
                    Return 0
            End Select
        Next
        DataDir = IO.Path.GetFullPath(DataDir)
        IO.Directory.CreateDirectory(DataDir)
        Databases.EnsureMaster()

        Dim listener As New TcpListener(ListenAddress, Port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in listening on {ListenAddress}:{Port}, data in {DataDir}")
        If SsrpPort > 0 Then
            Dim t As New Thread(AddressOf RunSsrp) With {.IsBackground = True}
            t.Start()
        End If
        Dim nextSpid = 51
        While True
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim spid = Interlocked.Increment(nextSpid)
            Dim th As New Thread(Sub() Call New TdsConnection(client, spid).Run()) With {.IsBackground = True}
            th.Start()
        End While
        Return 0
    End Function

    ''' <summary>SSRP (SQL Server Browser): tells clients which TCP port a named instance listens on.</summary>
    Private Sub RunSsrp()
        Try
            Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, SsrpPort))
                While True
                    Dim remote As New IPEndPoint(IPAddress.Any, 0)
                    Dim req = udp.Receive(remote)
                    If req.Length = 0 Then Continue While
                    Dim instance = "MSSQLSERVER"
                    If req(0) = 4 AndAlso req.Length > 1 Then
                        instance = Encoding.ASCII.GetString(req, 1, req.Length - 1).TrimEnd(ChrW(0)).ToUpperInvariant()
                    ElseIf req(0) <> 2 AndAlso req(0) <> 3 Then
                        Continue While
                    End If
                    Dim text = $"ServerName;{ServerName};InstanceName;{instance};IsClustered;No;Version;16.0.4096.0;tcp;{Port};;"
                    Dim body = Encoding.ASCII.GetBytes(text)
                    Dim resp = New Byte(body.Length + 2) {}
                    resp(0) = 5 : resp(1) = CByte(body.Length And &HFF) : resp(2) = CByte(body.Length >> 8)
                    Array.Copy(body, 0, resp, 3, body.Length)
                    udp.Send(resp, resp.Length, remote)
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("SSRP responder stopped: " & ex.Message)
        End Try
    End Sub

    Public Sub Log(msg As String)
        If Verbose Then Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & msg)
    End Sub
End Module
