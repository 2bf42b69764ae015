''' <summary>
''' Finds, opens and docks the purchase invoice screen for the main menu, the supplier list, the
''' purchase product lookup and the platform receiving paths.
''' </summary>
Public Module PurchaseEntryManager
    ''' <summary>
    ''' The purchase screen the user worked in last: the active document of the main menu's dock
    ''' panel when it is one, otherwise the most recently opened one still alive. Nothing when none
    ''' is open.
    ''' </summary>
    Public Function GetActivePurchaseEntry() As frmPurchaseEntry
        Dim mainMenu As frmMainMenu = FindMainMenu()
        If mainMenu IsNot Nothing AndAlso mainMenu.DockPanel1 IsNot Nothing Then
            Dim activeDocument = TryCast(mainMenu.DockPanel1.ActiveDocument, frmPurchaseEntry)
            If activeDocument IsNot Nothing AndAlso Not activeDocument.IsDisposed Then Return activeDocument
        End If

        Dim found As frmPurchaseEntry = Nothing
        For Each openForm As Form In Application.OpenForms
            Dim purchaseForm = TryCast(openForm, frmPurchaseEntry)
            If purchaseForm IsNot Nothing AndAlso Not purchaseForm.IsDisposed Then found = purchaseForm
        Next
        Return found
    End Function

    ''' <summary>
    ''' Shows the purchase screen for the user, reusing the open one. startNewInvoice clears it to a
    ''' new invoice (the platform receiving paths fill it afterwards).
    ''' </summary>
    Public Function CreateAndShowPurchaseEntry(userId As String, userType As String, Optional startNewInvoice As Boolean = False) As frmPurchaseEntry
        Dim purchaseForm As frmPurchaseEntry = GetActivePurchaseEntry()
        If purchaseForm Is Nothing Then purchaseForm = New frmPurchaseEntry()
        purchaseForm.lblUser.Text = If(userId, "").Trim()
        purchaseForm.lblUserType.Text = If(userType, "").Trim()

        Dim mainMenu As frmMainMenu = FindMainMenu()
        If mainMenu IsNot Nothing Then
            mainMenu.ShowScreen(purchaseForm)
        Else
            purchaseForm.Show()
        End If
        If startNewInvoice Then purchaseForm.NewInvoice()
        Return purchaseForm
    End Function

    ''' <summary>
    ''' The owner when it is a live purchase screen, else the active one; with none open, a new one
    ''' is shown only when createIfMissing is True.
    ''' </summary>
    Public Function ResolvePurchaseEntry(owner As Form, userId As String, userType As String, createIfMissing As Boolean) As frmPurchaseEntry
        Dim ownerPurchase = TryCast(owner, frmPurchaseEntry)
        If ownerPurchase IsNot Nothing AndAlso Not ownerPurchase.IsDisposed Then Return ownerPurchase
        Dim activePurchase = GetActivePurchaseEntry()
        If activePurchase IsNot Nothing Then Return activePurchase
        If Not createIfMissing Then Return Nothing
        Return CreateAndShowPurchaseEntry(userId, userType, False)
    End Function

    ''' <summary>Credit minus debit of the supplier's ledger rows: what is owed to the supplier.</summary>
    Friend Function SupplierLedgerBalance(connectionString As String, supplierCode As String) As Decimal
        If String.IsNullOrWhiteSpace(supplierCode) Then Return 0D
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(SUM(ISNULL(Credit,0)) - SUM(ISNULL(Debit,0)),0) FROM dbo.SupplierLedgerBook WHERE LTRIM(RTRIM(ISNULL(PartyID,'')))=@PartyID", cn)
                cmd.Parameters.AddWithValue("@PartyID", supplierCode.Trim())
                Return Convert.ToDecimal(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Private Function FindMainMenu() As frmMainMenu
        For Each openForm As Form In Application.OpenForms
            Dim mainMenu = TryCast(openForm, frmMainMenu)
            If mainMenu IsNot Nothing AndAlso Not mainMenu.IsDisposed Then Return mainMenu
        Next
        Return Nothing
    End Function
End Module
