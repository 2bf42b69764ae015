Imports Sales_and_Inventory_System

' Employees, roles, attendance and the fingerprint device (issue 16).
Public Class EmployeesTests

    Private Shared Function Punches(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("DeviceCode", GetType(String))
        table.Columns.Add("EmployeeName", GetType(String))
        table.Columns.Add("PunchTime", GetType(Date))
        table.Columns.Add("PunchState", GetType(Integer))
        For Each row In rows
            table.Rows.Add(row(0), "موظف " & CStr(row(0)), row(1), row(2))
        Next
        Return table
    End Function

    ' J-K04: the hours sheet pairs each check-in with the next check-out.
    <Fact>
    Public Sub ZkHoursPairInAndOut()
        Dim day As New Date(2026, 3, 10)
        Dim summary = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"7", day.AddHours(8), 0}, {"7", day.AddHours(16).AddMinutes(30), 1}), day, day.AddDays(1))
        Assert.Equal(1, summary.Rows.Count)
        Assert.Equal("08:30:00", summary.Rows(0)(2))
        Assert.Equal(8.5D, summary.Rows(0)(3))
        Assert.Equal(0, summary.Rows(0)(4))
    End Sub

    <Fact>
    Public Sub ZkHoursCutAtThePeriodAndFlagBrokenPairs()
        Dim day As New Date(2026, 3, 10)
        ' A night shift from the evening before counts only its part inside the period.
        Dim night = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"1", day.AddHours(-2), 0}, {"1", day.AddHours(6), 1}), day, day.AddDays(1))
        Assert.Equal("06:00:00", night.Rows(0)(2))

        ' An out with no in, an in left open and a pair over 24 hours add nothing and are flagged.
        Dim broken = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"2", day.AddHours(9), 1},
                    {"3", day.AddHours(9), 0},
                    {"4", day.AddHours(1), 0}, {"4", day.AddHours(1).AddDays(1).AddMinutes(1), 1}),
            day, day.AddDays(1))
        For Each row As DataRow In broken.Rows
            Assert.Equal(0D, row(3))
            Assert.Equal(1, row(4))
        Next
        Assert.Equal(3, broken.Rows.Count)

        ' The same punch read twice counts once.
        Dim twice = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"5", day.AddHours(8), 0}, {"5", day.AddHours(8), 0}, {"5", day.AddHours(10), 1}), day, day.AddDays(1))
        Assert.Equal("02:00:00", twice.Rows(0)(2))
        Assert.Equal(0, twice.Rows(0)(4))
    End Sub

    ' J-K05: without COM the test button reaches the code's own "SDK not installed" message.
    <Fact>
    Public Sub ZkDeviceTestReportsMissingSdk()
        Dim settings As New ZkDeviceSettings With {.Address = "127.0.0.1", .Port = 4370, .MachineNumber = 1}
        Dim ex = Assert.Throws(Of InvalidOperationException)(
            Sub() ZkAttendanceHelper.ReadZkDevice(settings, Date.Today, Date.Today.AddDays(1), True))
        Assert.Contains("غير مثبتة", ex.Message)
    End Sub

    <Fact>
    Public Sub ZkSettingsAreCheckedBeforeTheDevice()
        For Each bad In {New ZkDeviceSettings With {.Address = "zk.local"},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .Port = 0},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .MachineNumber = 0},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .CommKey = -1}}
            Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceHelper.ValidateZkSettings(bad))
        Next
        ' A reversed download period is refused before any device lookup.
        Dim good As New ZkDeviceSettings With {.Address = "10.0.0.5"}
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceHelper.ReadZkDevice(good, Date.Today, Date.Today, False))
    End Sub

    ' J-K06: a manual punch needs a reason and a user and may not lie in the future.
    <Fact>
    Public Sub ZkManualChangeIsRefusedWithoutReasonUserOrPastTime()
        Dim noDb = "Data Source=127.0.0.1,1;Initial Catalog=none;User ID=x;Password=y"
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 0, " ", "admin"))
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 0, "نسي البصمة", ""))
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 6, "نسي البصمة", "admin"))
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(2), 0, "نسي البصمة", "admin"))
    End Sub

End Class
