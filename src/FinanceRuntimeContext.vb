' Holds shared point-of-sale context and finds the signed-in user from the open main menu form.
' Both properties are module-wide state that the reset clears together; the user lookups scan open
' forms and read label text.
Option Strict On
Option Explicit On

Public Module FinanceRuntimeContext
    Public Property CurrentPosPointId As Integer = 0
    Public Property CurrentPosPointName As String = ""

    Public Sub ResetFinanceRuntimeContext()
        CurrentPosPointId = 0
        CurrentPosPointName = ""
    End Sub

    Public Function LoggedInUserId() As String
        For Each openForm As Form In Application.OpenForms
            Dim mainMenuForm As frmMainMenu = TryCast(openForm, frmMainMenu)
            If mainMenuForm Is Nothing OrElse mainMenuForm.lblUser Is Nothing Then Continue For

            ' A blank label is skipped so that a later main menu, or else the saved user setting,
            ' can supply the ID.
            If (mainMenuForm.lblUser.Text & "").Trim <> "" Then
                Return mainMenuForm.lblUser.Text.Trim
            End If
        Next

        Return (My.Settings.user & "").Trim
    End Function

    Public Function LoggedInUserType() As String
        For Each openForm As Form In Application.OpenForms
            Dim mainMenuForm As frmMainMenu = TryCast(openForm, frmMainMenu)
            If mainMenuForm Is Nothing OrElse mainMenuForm.lblUserType Is Nothing Then Continue For

            ' Returns from the first main menu that has the label, even when it is blank, and has
            ' no settings fallback.
            Return (mainMenuForm.lblUserType.Text & "").Trim
        Next

        Return ""
    End Function

End Module
