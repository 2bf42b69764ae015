''' <summary>
''' Plain data holders with no logic: device connection settings defaulting to an empty address,
''' port 4370 and machine number 1, plus a punch record with device, time, state, verify-mode and
''' work-code values.
''' </summary>
Public Class ZkDeviceSettings
    Public Property Address As String = ""
    Public Property Port As Integer = 4370
    Public Property MachineNumber As Integer = 1
    Public Property CommKey As Integer
End Class

Public Class ZkPunchRecord
    Public Property DeviceSerial As String
    Public Property DeviceCode As String
    Public Property PunchTime As DateTime
    Public Property PunchState As Integer
    Public Property VerifyMode As Integer
    Public Property WorkCode As Integer
End Class
