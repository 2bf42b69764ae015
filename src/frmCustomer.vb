Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The customer card: add a customer with its opening balance, edit its data (contacts, delivery
''' area and addresses, type, class, payment method, platform, cost-price sale and discounts), or
''' delete a customer that has no movements. The customer list and the incoming-call window fill it
''' for editing through LoadCustomerForEdit.
''' </summary>
Public Class frmCustomer
    Inherits Form

    ''' <summary>
    ''' The sub types and platform sources are stored by their text and matched again by text when a
    ''' customer is loaded. Renaming an entry therefore moves older customers to the first sub type,
    ''' or leaves them with no platform source selected.
    ''' </summary>
    Public Shared ReadOnly SubTypes As String() = {"فردى", "صيدلية", "شركة", "تامين"}
    ''' <summary>
    ''' Payment methods are stored by position, as SelectedIndex + 1, and loaded back by that
    ''' number. Reordering or inserting entries changes the meaning of every stored
    ''' PaymentMethodCode.
    ''' </summary>
    Public Shared ReadOnly PaymentMethods As String() = {"نقدي", "توصيل منزلي", "فيزا", "آجل", "تعاقد", "انستاباي", "محفظة"}
    Public Shared ReadOnly PlatformSources As String() = {"انستا", "طلبات", "فيزيتا", "شفاء", "واتس اب"}

    ''' <summary>
    ''' A non-blank text in this hidden label overrides the logged-in user in CurrentUserId.
    ''' </summary>
    Friend ReadOnly lblUser As New Label With {.Visible = False}
    ''' <summary>
    ''' Holds the database ID of the loaded customer. Empty text reads as 0 through Val, and 0 means
    ''' the card is a new customer.
    ''' </summary>
    Friend ReadOnly txtID As New TextBox With {.Visible = False}
    ''' <summary>
    ''' This box holds the customer code, which is a different value from the database ID.
    ''' </summary>
    Friend ReadOnly txtCustomerID As New TextBox
    Friend ReadOnly txtSearchCode As New TextBox
    Friend ReadOnly txtCustomerName As New TextBox
    Friend ReadOnly cmbGender As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly txtContactNo As New TextBox
    Friend ReadOnly txtContactNo2 As New TextBox
    Friend ReadOnly txtEmailID As New TextBox
    Friend ReadOnly txtAddress As New TextBox
    Friend ReadOnly txtCity As New TextBox
    Friend ReadOnly cmbDeliveryArea As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly cmbSubType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly cmbClassification As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly cmbPaymentMethod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly chkPlatform As New CheckBox With {.Text = "عميل منصة"}
    Friend ReadOnly cmbPlatformSource As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly chkSellAtCost As New CheckBox With {.Text = "البيع بسعر التكلفة"}
    Friend ReadOnly numAdditionalDiscount As New NumericUpDown With {.DecimalPlaces = 2}
    Friend ReadOnly numLocalDiscount As New NumericUpDown With {.DecimalPlaces = 2}
    Friend ReadOnly numImportedDiscount As New NumericUpDown With {.DecimalPlaces = 2}
    Friend ReadOnly numOtherDiscount As New NumericUpDown With {.DecimalPlaces = 2}
    Friend ReadOnly txtOpeningBalance As New TextBox
    Friend ReadOnly cmbOpeningBalanceType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly txtRemarks As New TextBox With {.Multiline = True, .Height = 50}
    Friend ReadOnly btnNew As New Button With {.Text = "جديد"}
    Friend ReadOnly btnSave As New Button With {.Text = "حفظ"}
    Friend ReadOnly btnUpdate As New Button With {.Text = "تعديل"}
    Friend ReadOnly btnDelete As New Button With {.Text = "حذف"}
    Friend ReadOnly btnAddresses As New Button With {.Text = "عناوين التوصيل"}
    Friend ReadOnly btnAreas As New Button With {.Text = "المناطق"}
    ''' <summary>The addresses edited in the addresses window; Nothing while they are not touched.</summary>
    Private _addresses As List(Of CustomerAddressItem)
    Private _savedName As String = ""

    Public Sub New()
        Text = "بيانات العميل"
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(760, 520)
        ' Lets the form's KeyDown handler see Escape even while a child control has focus.
        KeyPreview = True
        cmbGender.Items.AddRange({"ذكر", "أنثى"})
        cmbSubType.Items.AddRange(SubTypes)
        ' Reset selects index 3 ("D") by default, and LoadCustomerForEdit falls back to "D" when
        ' the stored classification is empty.
        cmbClassification.Items.AddRange({"A", "B", "C", "D"})
        cmbPaymentMethod.Items.AddRange(PaymentMethods)
        cmbPlatformSource.Items.AddRange(PlatformSources)
        ' Index 0 is the debit type. StoreCard posts the opening amount to Debit only when this
        ' text is exactly the first entry, and to Credit otherwise.
        cmbOpeningBalanceType.Items.AddRange({"مدين", "دائن"})
        ' With four columns, each row holds two caption/control pairs. The even columns size to
        ' their captions, and the odd columns share the width at 50% each.
        Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 4, .AutoScroll = True, .Padding = New Padding(8)}
        For i As Integer = 0 To 3
            fields.ColumnStyles.Add(New ColumnStyle(If(i Mod 2 = 0, SizeType.AutoSize, SizeType.Percent), 50))
        Next
        ' Captions and controls are paired by index, so both arrays must stay the same length and
        ' in the same order. The two empty captions belong to the two check boxes, which carry
        ' their own text.
        Dim captions As String() = {"كود العميل", "كود البحث", "اسم العميل", "النوع", "الموبايل", "موبايل آخر", "البريد", "المدينة", "العنوان", "المنطقة",
                                    "نوع العميل", "التصنيف", "طريقة الدفع", "", "", "المنصة", "خصم إضافي %", "خصم المحلي %", "خصم المستورد %", "خصم أخرى %",
                                    "الرصيد الافتتاحي", "نوع الرصيد", "ملاحظات"}
        Dim boxes As Control() = {txtCustomerID, txtSearchCode, txtCustomerName, cmbGender, txtContactNo, txtContactNo2, txtEmailID, txtCity, txtAddress, cmbDeliveryArea,
                                  cmbSubType, cmbClassification, cmbPaymentMethod, chkSellAtCost, chkPlatform, cmbPlatformSource, numAdditionalDiscount, numLocalDiscount, numImportedDiscount, numOtherDiscount,
                                  txtOpeningBalance, cmbOpeningBalanceType, txtRemarks}
        ' The TableLayoutPanel places added controls cell by cell across the four columns. Each
        ' iteration adds one caption and one control, so every second iteration starts a new row.
        For i As Integer = 0 To boxes.Length - 1
            fields.Controls.Add(New Label With {.Text = captions(i), .AutoSize = True, .Anchor = AnchorStyles.Right})
            boxes(i).Dock = DockStyle.Fill
            fields.Controls.Add(boxes(i))
        Next
        ' The close button is a local variable because nothing else refers to it.
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(6)}
        Dim btnClose As New Button With {.Text = "إغلاق"}
        For Each b As Button In {btnNew, btnSave, btnUpdate, btnDelete, btnAddresses, btnAreas, btnClose}
            b.Size = New Size(100, 32)
            buttons.Controls.Add(b)
        Next
        ' The fill panel comes first in the collection, so the docking layout gives the bottom
        ' button strip its height before the fill panel takes the rest.
        Controls.AddRange({fields, buttons, lblUser, txtID})
        AddHandler btnNew.Click, Sub() Reset()
        AddHandler btnSave.Click, AddressOf btnSave_Click
        AddHandler btnUpdate.Click, AddressOf btnUpdate_Click
        AddHandler btnDelete.Click, AddressOf btnDelete_Click
        AddHandler btnAddresses.Click, AddressOf btnAddresses_Click
        AddHandler btnAreas.Click, AddressOf btnAreas_Click
        AddHandler btnClose.Click, Sub() Close()
        ' The source list can be used only while the platform box is checked. Reset also disables
        ' it directly, because setting Checked to False when it is already False raises no
        ' CheckedChanged.
        AddHandler chkPlatform.CheckedChanged, Sub() cmbPlatformSource.Enabled = chkPlatform.Checked
        AddHandler KeyDown, Sub(s As Object, e As KeyEventArgs) If e.KeyCode = Keys.Escape Then Close()
        ' Constructing the card already opens a database connection, because Reset loads the areas
        ' and fetches the next code.
        Reset()
    End Sub

    ''' <summary>
    ''' Every log entry and sync request made by this card takes its user from here.
    ''' </summary>
    Private Function CurrentUserId() As String
        Return If(lblUser.Text.Trim() <> "", lblUser.Text.Trim(), FinanceRuntimeContext.LoggedInUserId())
    End Function

    ''' <summary>Clears the card for a new customer, with the next free number as its code.</summary>
    Public Sub Reset()
        ' Clearing txtID puts the card back into new-customer mode, because Val("") is 0
        ' everywhere the ID is read.
        For Each box As TextBox In {txtID, txtCustomerID, txtSearchCode, txtCustomerName, txtContactNo, txtContactNo2, txtEmailID, txtAddress, txtCity, txtRemarks}
            box.Text = ""
        Next
        For Each number As NumericUpDown In {numAdditionalDiscount, numLocalDiscount, numImportedDiscount, numOtherDiscount}
            number.Value = 0D
        Next
        ' These are the defaults for a new card: the first gender, sub type and payment method,
        ' class "D", no platform and a zero debit opening balance.
        cmbGender.SelectedIndex = 0
        cmbSubType.SelectedIndex = 0
        cmbClassification.SelectedIndex = 3
        cmbPaymentMethod.SelectedIndex = 0
        chkPlatform.Checked = False
        cmbPlatformSource.SelectedIndex = -1
        cmbPlatformSource.Enabled = False
        chkSellAtCost.Checked = False
        txtOpeningBalance.Text = "0"
        cmbOpeningBalanceType.SelectedIndex = 0
        ' These lines undo the locks that LoadCustomerForEdit sets for edit mode.
        txtCustomerID.ReadOnly = False
        txtOpeningBalance.ReadOnly = False
        cmbOpeningBalanceType.Enabled = True
        btnSave.Enabled = True
        btnUpdate.Enabled = False
        btnDelete.Enabled = False
        ' With Nothing here, StoreCard leaves the stored addresses untouched.
        _addresses = Nothing
        _savedName = ""
        ' If loading the areas or the next code fails, only a message is shown. The code box then
        ' stays blank, and ValidateCard refuses to save until a code is typed.
        Try
            LoadAreas(0)
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The code is fetched outside any save transaction, so it is only a proposal.
                ' ValidateCard checks again at save time that no other customer uses it.
                txtCustomerID.Text = CodeNumberingHelper.NextNumericCode(cn, Nothing, "Customer", "CustomerID", "CustomerSearchCode")
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' DisplayMember and ValueMember are set before DataSource, so the new binding uses them at
    ''' once. The whole list is rebuilt each time and then selected by ID.
    ''' </summary>
    Private Sub LoadAreas(selectedAreaId As Integer)
        cmbDeliveryArea.DisplayMember = "DisplayText"
        cmbDeliveryArea.ValueMember = "AreaID"
        cmbDeliveryArea.DataSource = DeliveryAreaHelper.BuildDeliveryAreaLookupTable(cs)
        cmbDeliveryArea.SelectedValue = selectedAreaId
    End Sub

    Private Function SelectedAreaId() As Object
        Dim area = TryCast(cmbDeliveryArea.SelectedItem, DataRowView)
        If area Is Nothing OrElse CInt(area("AreaID")) <= 0 Then Return DBNull.Value
        Return area("AreaID")
    End Function

    ''' <summary>Fills the card with a customer for editing. The code and the opening balance stay as they are.</summary>
    Public Sub LoadCustomerForEdit(customerCode As String)
        ' When the schema check fails, the card is left as it was, with no message from here.
        If Not DatabaseUpgradeHelper.EnsureCustomerSchema(cs) Then Return
        Dim table As New DataTable()
        Using cn As New SqlConnection(cs)
            ' The stored code is compared after trimming, so padded codes still match. TOP 1 picks
            ' a single row even if the code appears more than once.
            Using da As New SqlDataAdapter("SELECT TOP 1 * FROM dbo.Customer WHERE LTRIM(RTRIM(CustomerID))=@Code", cn)
                da.SelectCommand.Parameters.AddWithValue("@Code", If(customerCode, "").Trim())
                da.Fill(table)
            End Using
        End Using
        ' For an unknown code, the card keeps its current contents because Reset has not run yet.
        If table.Rows.Count = 0 Then
            MessageBox.Show("العميل غير موجود: " & customerCode, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Reset runs first so edit state, pending addresses and any field the row lacks fall back
        ' to new-card defaults before the row's values are written over them.
        Reset()
        Dim r As DataRow = table.Rows(0)
        ' A column missing from the table reads as "", and so does a NULL, because
        ' Convert.ToString of DBNull returns an empty string.
        Dim textOf = Function(column As String) If(table.Columns.Contains(column), Convert.ToString(r(column)).Trim(), "")
        ' Val reads the leading number with '.' as the decimal point. For example, "12.5" gives
        ' 12.5, while "" or NULL gives 0.
        Dim numberOf = Function(column As String) CDec(Val(textOf(column)))
        ' A bit column converts to "True", and a numeric flag may read "1". Any other value counts
        ' as unchecked.
        Dim flagOf = Function(column As String) textOf(column) = "True" OrElse textOf(column) = "1"
        txtID.Text = textOf("ID")
        txtCustomerID.Text = textOf("CustomerID")
        txtSearchCode.Text = textOf("CustomerSearchCode")
        txtCustomerName.Text = textOf("Name")
        _savedName = txtCustomerName.Text
        ' IndexOf returns -1 for an unknown value, which Math.Max turns into the first item.
        cmbGender.SelectedIndex = Math.Max(0, cmbGender.Items.IndexOf(textOf("Gender")))
        txtContactNo.Text = textOf("ContactNo")
        txtContactNo2.Text = textOf("ContactNo2")
        txtEmailID.Text = textOf("EmailID")
        txtAddress.Text = textOf("Address")
        txtCity.Text = textOf("City")
        LoadAreas(CInt(numberOf("DeliveryAreaID")))
        cmbSubType.SelectedIndex = Math.Max(0, cmbSubType.Items.IndexOf(textOf("CustomerSubType")))
        ' An empty class becomes "D". An unknown non-empty class becomes index 0, "A".
        cmbClassification.SelectedIndex = Math.Max(0, cmbClassification.Items.IndexOf(If(textOf("CustomerClassification") = "", "D", textOf("CustomerClassification"))))
        ' The code is clamped to the range 1 to the list length, then made zero-based. For
        ' example, code 3 selects index 2, a NULL or 0 selects index 0, and 9 selects the last
        ' entry.
        cmbPaymentMethod.SelectedIndex = Math.Max(1, Math.Min(PaymentMethods.Length, CInt(numberOf("PaymentMethodCode")))) - 1
        ' Checking the box here raises CheckedChanged, which enables the source list before its
        ' value is set below.
        chkPlatform.Checked = flagOf("IsPlatformCustomer")
        ' A source that is not in the list gives -1, so nothing is selected.
        cmbPlatformSource.SelectedIndex = cmbPlatformSource.Items.IndexOf(textOf("PlatformSource"))
        chkSellAtCost.Checked = flagOf("SellAtCost")
        ' The values are capped at 100, the NumericUpDown's default Maximum, because setting a
        ' Value above Maximum throws.
        numAdditionalDiscount.Value = Math.Min(100D, numberOf("AdditionalDiscountPercent"))
        numLocalDiscount.Value = Math.Min(100D, numberOf("LocalOriginDiscount"))
        numImportedDiscount.Value = Math.Min(100D, numberOf("ImportedOriginDiscount"))
        numOtherDiscount.Value = Math.Min(100D, numberOf("OtherOriginDiscount"))
        ' The balance is written with the invariant culture so ValidateCard's invariant parse
        ' reads it back. For example, 1500.50 is shown as "1500.5".
        txtOpeningBalance.Text = numberOf("OpeningBalance").ToString("0.##", CultureInfo.InvariantCulture)
        ' Any type other than the credit text loads as debit.
        cmbOpeningBalanceType.SelectedIndex = If(textOf("OpeningBalanceType") = "دائن", 1, 0)
        txtRemarks.Text = textOf("Remarks")
        ' In edit mode the code and opening balance are locked. The update path of StoreCard never
        ' writes CustomerID, OpeningBalance or OpeningBalanceType.
        txtCustomerID.ReadOnly = True
        txtOpeningBalance.ReadOnly = True
        cmbOpeningBalanceType.Enabled = False
        btnSave.Enabled = False
        btnUpdate.Enabled = True
        btnDelete.Enabled = True
    End Sub

    ''' <summary>The first reason the card cannot be stored, or "".</summary>
    Friend Function ValidateCard(cn As SqlConnection, tr As SqlTransaction) As String
        If txtCustomerID.Text.Trim() = "" Then Return "اكتب كود العميل."
        If txtCustomerName.Text.Trim() = "" Then Return "اكتب اسم العميل."
        Dim opening As Decimal
        ' NumberStyles.Number with the invariant culture accepts "1,500.5" and similar input. A
        ' text that does not parse and a negative amount are both rejected.
        If Not Decimal.TryParse(txtOpeningBalance.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, opening) OrElse opening < 0D Then
            Return "الرصيد الافتتاحي يجب أن يكون رقمًا موجبًا أو صفرًا."
        End If
        If chkPlatform.Checked AndAlso cmbPlatformSource.SelectedIndex < 0 Then Return "اختار المنصة."
        ' Searches every other customer (ID<>@ID) whose trimmed code or search code equals either
        ' this code or this search code. A new card sends ID 0, so it is compared against every
        ' row.
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Customer WHERE ID<>@ID AND (LTRIM(RTRIM(CustomerID)) IN (@Code,@Search) OR LTRIM(RTRIM(ISNULL(CustomerSearchCode,N''))) IN (@Code,@Search))", cn, tr)
            cmd.Parameters.AddWithValue("@ID", CInt(Val(txtID.Text)))
            cmd.Parameters.AddWithValue("@Code", txtCustomerID.Text.Trim())
            ' A blank search code is checked as the code itself. For example, new code "105" with
            ' no search code conflicts with any customer whose code or search code is "105".
            cmd.Parameters.AddWithValue("@Search", If(txtSearchCode.Text.Trim() = "", txtCustomerID.Text.Trim(), txtSearchCode.Text.Trim()))
            If CInt(cmd.ExecuteScalar()) > 0 Then Return "كود العميل أو كود البحث مستخدم لعميل آخر."
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Both the insert and update paths fill the row through the same UPDATE, so these parameters
    ''' serve both.
    ''' </summary>
    Private Sub AddCardParameters(cmd As SqlCommand)
        ' CObj makes both branches of If typed as Object, so a blank search code is stored as
        ' NULL.
        cmd.Parameters.AddWithValue("@Search", If(txtSearchCode.Text.Trim() = "", CObj(DBNull.Value), txtSearchCode.Text.Trim()))
        cmd.Parameters.AddWithValue("@Name", txtCustomerName.Text.Trim())
        cmd.Parameters.AddWithValue("@Gender", cmbGender.Text)
        cmd.Parameters.AddWithValue("@ContactNo", txtContactNo.Text.Trim())
        cmd.Parameters.AddWithValue("@ContactNo2", txtContactNo2.Text.Trim())
        cmd.Parameters.AddWithValue("@EmailID", txtEmailID.Text.Trim())
        cmd.Parameters.AddWithValue("@Address", txtAddress.Text.Trim())
        cmd.Parameters.AddWithValue("@City", txtCity.Text.Trim())
        cmd.Parameters.AddWithValue("@Area", SelectedAreaId())
        ' The stored State is the selected area's name, or "" when no real area is selected.
        cmd.Parameters.AddWithValue("@State", If(SelectedAreaId() Is DBNull.Value, "", CStr(CType(cmbDeliveryArea.SelectedItem, DataRowView)("AreaName"))))
        cmd.Parameters.AddWithValue("@SubType", cmbSubType.Text)
        cmd.Parameters.AddWithValue("@Class", cmbClassification.Text)
        ' Matches the clamped decoding in LoadCustomerForEdit: index 0 is stored as code 1.
        cmd.Parameters.AddWithValue("@Pay", cmbPaymentMethod.SelectedIndex + 1)
        cmd.Parameters.AddWithValue("@Platform", chkPlatform.Checked)
        ' The source is stored only for platform customers. A selection left over after the box is
        ' unchecked is stored as NULL.
        cmd.Parameters.AddWithValue("@Source", If(chkPlatform.Checked, CObj(cmbPlatformSource.Text), DBNull.Value))
        cmd.Parameters.AddWithValue("@AtCost", chkSellAtCost.Checked)
        cmd.Parameters.AddWithValue("@Discount", numAdditionalDiscount.Value)
        cmd.Parameters.AddWithValue("@Local", numLocalDiscount.Value)
        cmd.Parameters.AddWithValue("@Imported", numImportedDiscount.Value)
        cmd.Parameters.AddWithValue("@Other", numOtherDiscount.Value)
        cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
    End Sub

    ''' <summary>
    ''' Stores the card in one transaction: a new customer with its opening row in the ledger (debit
    ''' for a balance the customer owes, مدين, credit otherwise), or the edited data with the new
    ''' name carried to the opening row; the addresses when they were edited. Returns the ID, or 0.
    ''' </summary>
    Private Function StoreCard(insert As Boolean) As Integer
        ' Called before any database work, with the action's caption.
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(cs, If(insert, "إضافة عميل", "تعديل عميل"))
        ' A failed schema check returns 0, which both callers treat as not stored.
        If Not DatabaseUpgradeHelper.EnsureCustomerSchema(cs) Then Return 0
        ' For an insert, this value is replaced below by the newly allocated ID.
        Dim customerDbId As Integer = CInt(Val(txtID.Text))
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' Validation shares the write transaction, so the uniqueness check and the write
                ' run in one unit.
                Dim problem = ValidateCard(cn, tr)
                If problem <> "" Then
                    tr.Rollback()
                    MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return 0
                End If
                ' This parse cannot fail, because ValidateCard has just parsed the same text with
                ' the same styles and culture.
                Dim opening As Decimal = Decimal.Parse(txtOpeningBalance.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture)
                If insert Then
                    ' UPDLOCK and HOLDLOCK keep the range locked until commit, so two concurrent
                    ' inserts cannot get the same MAX+1. An empty table yields 1.
                    Using maxCmd As New SqlCommand("SELECT ISNULL(MAX(ID),0)+1 FROM dbo.Customer WITH (UPDLOCK, HOLDLOCK)", cn, tr)
                        customerDbId = CInt(maxCmd.ExecuteScalar())
                    End Using
                    ' Creates a skeleton row holding only the ID, code, opening balance and type.
                    ' The UPDATE that follows in the same transaction fills in the rest.
                    Using cmd As New SqlCommand("INSERT INTO dbo.Customer(ID,CustomerID,[Name],Gender,Address,City,State,ZipCode,ContactNo,EmailID,Remarks,CustomerType,OpeningBalance,OpeningBalanceType) " &
                                                "VALUES(@ID,@Code,N'',N'',N'',N'',N'',N'',N'',N'',N'',N'Regular',@Opening,@OpeningType)", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", customerDbId)
                        cmd.Parameters.AddWithValue("@Code", txtCustomerID.Text.Trim())
                        cmd.Parameters.AddWithValue("@Opening", opening)
                        cmd.Parameters.AddWithValue("@OpeningType", cmbOpeningBalanceType.Text)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                ' The opening row carries the customer's name (at most 50 letters): the customer
                ' ledger tells the customer's own opening by it.
                Dim openingSql As String = If(insert,
                    If(opening = 0D, "", "INSERT INTO dbo.LedgerBook([Date],[Name],LedgerNo,Label,Debit,Credit,PartyID) VALUES(GETDATE(),LEFT(@Name,50),@Code,@Label,@Debit,@Credit,@Code)"),
                    "UPDATE dbo.LedgerBook SET [Name]=LEFT(@Name,50) WHERE LTRIM(RTRIM(PartyID))=@Code AND LTRIM(RTRIM(Label))=@Label AND LTRIM(RTRIM([Name]))=LEFT(@OldName,50)")
                ' For an insert with a nonzero opening amount, one ledger row is written with the
                ' code as LedgerNo and PartyID; a zero amount writes no row. For example, 200 of
                ' debit posts Debit 200 and Credit 0, and 200 of credit posts the reverse. An
                ' update only renames opening rows whose name equals the first 50 letters of the
                ' old name.
                Dim debitSide As Boolean = cmbOpeningBalanceType.Text = "مدين"
                ' The opening statement is appended to the same batch after a semicolon. When it
                ' is empty, the batch is just the UPDATE.
                Using cmd As New SqlCommand("UPDATE dbo.Customer SET CustomerSearchCode=@Search,[Name]=@Name,Gender=@Gender,ContactNo=@ContactNo,ContactNo2=@ContactNo2,EmailID=@EmailID,Address=@Address,City=@City,DeliveryAreaID=@Area,State=@State," &
                                            "CustomerSubType=@SubType,CustomerClassification=@Class,PaymentMethodCode=@Pay,IsPlatformCustomer=@Platform,PlatformSource=@Source,SellAtCost=@AtCost,AdditionalDiscountPercent=@Discount," &
                                            "LocalOriginDiscount=@Local,ImportedOriginDiscount=@Imported,OtherOriginDiscount=@Other,Remarks=@Remarks,UpdatedAt=GETDATE() WHERE ID=@ID;" & openingSql, cn, tr)
                    ' Every parameter is added on both paths. The batch uses only the ones its SQL
                    ' names.
                    AddCardParameters(cmd)
                    cmd.Parameters.AddWithValue("@ID", customerDbId)
                    cmd.Parameters.AddWithValue("@Code", txtCustomerID.Text.Trim())
                    cmd.Parameters.AddWithValue("@OldName", _savedName)
                    cmd.Parameters.AddWithValue("@Label", PartyLedgerBalanceHelper.OpeningLedgerLabel)
                    cmd.Parameters.AddWithValue("@Debit", If(debitSide, opening, 0D))
                    cmd.Parameters.AddWithValue("@Credit", If(debitSide, 0D, opening))
                    cmd.ExecuteNonQuery()
                End Using
                ' Addresses are saved only after the addresses window was used. Saving inside this
                ' transaction gives a new customer's addresses its newly allocated ID.
                If _addresses IsNot Nothing AndAlso CustomerAddressHelper.EnsureCustomerAddressSchema(cs) Then
                    CustomerAddressHelper.SaveCustomerAddresses(cn, tr, customerDbId, _addresses)
                End If
                ' Any exception before this point leaves the Using block, and disposing an
                ' uncommitted SqlTransaction rolls it back.
                tr.Commit()
            End Using
        End Using
        ' Writing the ID and name back means a later update finds this row and its opening ledger
        ' row under the current name.
        txtID.Text = customerDbId.ToString()
        _savedName = txtCustomerName.Text.Trim()
        ' Logging and the sync request run only after the commit, so they never record a store
        ' that was rolled back.
        ModFunc.LogFunc(CurrentUserId(), If(insert, "added", "updated") & " customer '" & txtCustomerID.Text.Trim() & "'")
        CustomerMasterSyncHelper.QueueCustomerMasterSyncForAllBranches(cs, customerDbId, CustomerMasterSyncHelper.CustomerMasterOperationUpsert, CurrentUserId())
        Return customerDbId
    End Function

    ''' <summary>
    ''' Returns the new customer's database ID, or 0 when nothing was stored.
    ''' </summary>
    Friend Function SaveNewCustomer() As Integer
        Return StoreCard(True)
    End Function

    ''' <summary>
    ''' Without a loaded customer ID, StoreCard is not called and the result is False, with no
    ''' message.
    ''' </summary>
    Friend Function UpdateCustomer() As Boolean
        Return CInt(Val(txtID.Text)) > 0 AndAlso StoreCard(False) > 0
    End Function

    ''' <summary>
    ''' Deletes a customer that has no sales and no ledger rows besides its opening balance; the
    ''' cash customer stays.
    ''' </summary>
    Friend Function DeleteCustomer() As Boolean
        Dim customerDbId As Integer = CInt(Val(txtID.Text))
        Dim code As String = txtCustomerID.Text.Trim()
        If customerDbId <= 0 Then Return False
        ' The cash customer is refused before the branch check or any database access.
        If CashCustomerHelper.IsCashCustomerCode(code) Then
            MessageBox.Show("عميل النقدي لا يُحذف.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(cs, "حذف عميل")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Adds the customer's invoices, counted by database ID, to its ledger rows under any
            ' label other than the opening label. For example, a customer with only an opening row
            ' counts 0 and may be deleted, while one payment row blocks deletion.
            Using cmd As New SqlCommand("SELECT (SELECT COUNT(*) FROM dbo.InvoiceInfo WHERE CustomerID=@ID) + (SELECT COUNT(*) FROM dbo.LedgerBook WHERE LTRIM(RTRIM(PartyID))=@Code AND LTRIM(RTRIM(Label))<>@Label)", cn)
                cmd.Parameters.AddWithValue("@ID", customerDbId)
                cmd.Parameters.AddWithValue("@Code", code)
                cmd.Parameters.AddWithValue("@Label", PartyLedgerBalanceHelper.OpeningLedgerLabel)
                If CInt(cmd.ExecuteScalar()) > 0 Then
                    MessageBox.Show("العميل له فواتير أو حركات في كشف الحساب؛ لا يمكن حذفه.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End Using
            ' The default button is No, so pressing Enter does not delete.
            If MessageBox.Show("حذف العميل " & txtCustomerName.Text.Trim() & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False
            ' A branch deletes the customer by the ID its payload carries.
            Dim payload As String = CustomerMasterSyncHelper.CreateCustomerMasterSyncPayload(cs, customerDbId)
            ' The payload was built before this transaction, while the customer row still exists.
            ' The deletes then remove the addresses (when that table exists), all ledger rows for
            ' the code, and finally the customer row, as one unit.
            Using tr = cn.BeginTransaction()
                Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.CustomerAddress',N'U') IS NOT NULL DELETE FROM dbo.CustomerAddress WHERE CustomerDbID=@ID; DELETE FROM dbo.LedgerBook WHERE LTRIM(RTRIM(PartyID))=@Code; DELETE FROM dbo.Customer WHERE ID=@ID;", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", customerDbId)
                    cmd.Parameters.AddWithValue("@Code", code)
                    cmd.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
            ' The delete is logged and queued for the branches only after the commit, and the
            ' request carries the payload built earlier.
            ModFunc.LogFunc(CurrentUserId(), "deleted customer '" & code & "'")
            CustomerMasterSyncHelper.QueueCustomerMasterSyncForAllBranches(cs, customerDbId, CustomerMasterSyncHelper.CustomerMasterOperationDelete, CurrentUserId(), "", payload)
        End Using
        Return True
    End Function

    ''' <summary>A modal card closes with OK after storing; otherwise it clears for the next customer.</summary>
    Private Sub Done(message As String)
        MessageBox.Show(message, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        If Modal Then DialogResult = DialogResult.OK Else Reset()
    End Sub

    ''' <summary>
    ''' Async Sub lets the welcome be awaited from a click handler. Exceptions from the save and the
    ''' welcome are both caught below.
    ''' </summary>
    Private Async Sub btnSave_Click(sender As Object, e As EventArgs)
        Try
            If SaveNewCustomer() <= 0 Then Return
            ' The code and phone are read before Done, because Done may Reset and clear the card.
            Dim code As String = txtCustomerID.Text.Trim()
            Dim hasPhone As Boolean = txtContactNo.Text.Trim() <> ""
            Done("تم حفظ العميل.")
            If hasPhone Then Await SendWelcomeAsync(code)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The WhatsApp welcome to a new customer, as the WhatsApp settings' "after customer save" mode
    ''' says: 0 never, 1 ask, 2 always. Nothing is sent while WhatsApp is not set up.
    ''' </summary>
    Friend Async Function SendWelcomeAsync(customerCode As String) As Task(Of Boolean)
        ' If the settings cannot be loaded, nothing is sent and no message is shown.
        Dim mode As Integer
        Try
            mode = WhatsAppHelper.LoadWhatsAppSettingsFromIni().AfterCustomerSaveMode
        Catch
            Return False
        End Try
        ' Any mode other than 0 or 1 sends without asking.
        If mode = 0 OrElse CashCustomerHelper.IsCashCustomerCode(customerCode) Then Return False
        If mode = 1 AndAlso MessageBox.Show("إرسال رسالة ترحيب للعميل على واتساب؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        Try
            ' Returns True only when the helper reports success. A False result or an exception
            ' shows a warning and returns False.
            If Await WhatsAppHelper.SendWelcomeWhatsAppAfterSaveAsync(customerCode) Then Return True
            MessageBox.Show("تعذر إرسال رسالة الترحيب على واتساب.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return False
    End Function

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs)
        Try
            If UpdateCustomer() Then Done("تم تعديل بيانات العميل.")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs)
        Try
            If DeleteCustomer() Then Done("تم حذف العميل.")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>The customer's delivery addresses; they are stored with the card.</summary>
    Private Sub btnAddresses_Click(sender As Object, e As EventArgs)
        ' Uses pending edits if there are any. Otherwise it loads the stored addresses by ID,
        ' which is 0 for a new customer.
        Dim current As List(Of CustomerAddressItem) = If(_addresses, CustomerAddressHelper.LoadCustomerAddresses(cs, CInt(Val(txtID.Text))))
        ' An empty list is seeded with the typed address as its default, so that address is not
        ' lost when the window opens.
        If current.Count = 0 AndAlso txtAddress.Text.Trim() <> "" Then current.Add(New CustomerAddressItem With {.AddressText = txtAddress.Text.Trim(), .IsDefault = True})
        Using dialog As New frmCustomerAddresses(txtCustomerName.Text, current)
            ' Cancelling keeps the previous pending list, or Nothing, unchanged.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The accepted list is stored only on the next save. Until then, the address box shows
            ' its default address.
            _addresses = dialog.Addresses
            txtAddress.Text = CustomerAddressHelper.DefaultAddressText(_addresses)
        End Using
    End Sub

    Private Sub btnAreas_Click(sender As Object, e As EventArgs)
        ' The current area is remembered because the areas window may change the list. The combo
        ' is then rebuilt and the same area selected again.
        Dim keep As Object = SelectedAreaId()
        Using areas As New frmDeliveryAreas()
            areas.ShowDialog(Me)
        End Using
        LoadAreas(If(keep Is DBNull.Value, 0, CInt(keep)))
    End Sub
End Class
