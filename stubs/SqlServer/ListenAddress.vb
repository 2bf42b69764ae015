' The loopback address the stand-in listens on: --address, 127.0.0.1 by default. A second stand-in
' on another loopback address (for example 127.0.0.2, with its own --data folder) stands for another
' SQL Server machine, such as a branch's server that the head office reaches by its address.
Imports System.Net

Partial Module Program
    Public ListenAddress As IPAddress = IPAddress.Loopback
End Module
