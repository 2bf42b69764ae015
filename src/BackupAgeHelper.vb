Imports System.Data.SqlClient

''' <summary>
''' بيشيك على عمر آخر نسخة احتياطية للقاعدة عشان يظهر تحذير لو النسخ واقف.
''' </summary>
Public Module BackupAgeHelper

    Public Const SupportPhone As String = "01000000000"
    Public Const MaxBackupAgeHours As Integer = 24

    Public Class BackupAgeResult
        ''' <summary>
        ''' آخر نسخة احتياطية (full backup) معمولة على القاعدة دي.
        ''' </summary>
        Public LastBackup As DateTime?

        ''' <summary>
        ''' عدد الساعات من آخر نسخة.
        ''' </summary>
        Public HoursSince As Integer

        ''' <summary>
        ''' آخر نسخة عدى عليها 24 ساعة أو أكتر.
        ''' </summary>
        Public IsOverdue As Boolean
    End Class

    ''' <summary>
    ''' بيجيب آخر نسخة full من msdb، ولو مفيش بيحسب من تاريخ إنشاء القاعدة.
    ''' بيرجع Nothing لو حصل خطأ.
    ''' </summary>
    Public Function CheckBackupAge(connectionString As String) As BackupAgeResult
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand("
SELECT
    (SELECT MAX(b.backup_finish_date) FROM msdb.dbo.backupset b WHERE b.database_name = DB_NAME() AND b.type = 'D') AS LastBackup,
    (SELECT d.create_date FROM sys.databases d WHERE d.database_id = DB_ID()) AS CreatedAt,
    GETDATE() AS ServerNow;", conn)
                    cmd.CommandTimeout = 15

                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        If Not reader.Read() Then Return Nothing

                        ' Both times are taken on the server, so the client clock does not affect
                        ' the age.
                        Dim serverNow As DateTime = CDate(reader("ServerNow"))

                        Dim info As New BackupAgeResult()
                        Dim base As DateTime

                        ' When no full backup exists, age counts from the database creation date
                        ' and LastBackup stays Nothing. That selects the "no backup" message.
                        If IsDBNull(reader("LastBackup")) Then
                            If IsDBNull(reader("CreatedAt")) Then Return Nothing
                            base = CDate(reader("CreatedAt"))
                        Else
                            base = CDate(reader("LastBackup"))
                            info.LastBackup = base
                        End If

                        ' Fractions are floored and negatives are clamped to 0. For example, 47.9
                        ' hours gives 47, and a backup time later than the server clock gives 0.
                        info.HoursSince = CInt(Math.Max(0, Math.Floor((serverNow - base).TotalHours)))
                        info.IsOverdue = (info.HoursSince >= MaxBackupAgeHours)

                        Return info
                    End Using
                End Using
            End Using
        Catch
            ' Any failure, including no permission on msdb, returns Nothing, so callers must treat
            ' Nothing as unknown rather than overdue.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' بيبني نص التحذير اللي بيظهر للمستخدم.
    ''' </summary>
    Public Function BuildWarningText(info As BackupAgeResult) As String
        Dim ageStr As String
        ' Under 48 hours the age is shown in hours, for example "47 ساعة".
        If info.HoursSince >= 48 Then
            ' Days are hours divided by MaxBackupAgeHours, so this count depends on that constant
            ' being 24. For example, 75 hours gives 3.
            Dim days = info.HoursSince \ MaxBackupAgeHours
            ageStr = days.ToString() & If(days <= 10, " أيام", " يوم")
        Else
            ageStr = info.HoursSince.ToString() & " ساعة"
        End If

        Dim head As String
        ' "h:mm" is a 12-hour clock, so the suffix comes from Hour. For example, 14:05 prints
        ' "2:05 م".
        If info.LastBackup.HasValue Then
            Dim lb As DateTime = info.LastBackup.Value
            head = "النسخ الاحتياطي واقف من " & ageStr & "." & vbCrLf &
                   "آخر نسخة: " & lb.ToString("dd/MM/yyyy") & " الساعة " & lb.ToString("h:mm") &
                   If(lb.Hour < 12, " ص", " م")
        Else
            head = "مفيش ولا نسخة احتياطية من " & ageStr & "."
        End If

        Return head & vbCrLf &
               "يجب الاتصال بمندوب الدعم لشركة نوفا:" & vbCrLf &
               SupportPhone
    End Function

End Module
