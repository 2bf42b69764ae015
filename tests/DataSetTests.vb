Imports System.Data.SqlClient
Imports Sales_and_Inventory_System

' The typed DataSets and their table adapters on the SQL Server stand-in: the adapters
' connect through the working connection and fill and save the restored tables.
Public Class DataSetTests
    Implements IDisposable

    ''' <summary>
    ''' Read when the instance is built, before the test replaces the setting, so Dispose can put it
    ''' back; xUnit builds and disposes one instance for each test.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    Public Sub Dispose() Implements IDisposable.Dispose
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub

    Private Shared Sub Exec(cs As String, sql As String)
        TestSql.Exec(cs, sql)
    End Sub

    <Fact>
    Public Sub TableAdaptersFillAndSaveTheRestoredTablesThroughTheWorkingConnection()
        ' The port comes from an environment variable; the catalog is appended separately, first
        ' master to create the database if missing, then the test database itself.
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Exec(server & "Initial Catalog=master", "IF DB_ID('DataSetTests') IS NULL CREATE DATABASE DataSetTests")
        Dim cs = server & "Initial Catalog=DataSetTests"
        ' Tables are created only when missing and then emptied, so every run starts from exactly
        ' the one product row inserted here, with a NULL Description.
        Exec(cs, "
IF OBJECT_ID('dbo.Product') IS NULL CREATE TABLE dbo.Product (PID INT PRIMARY KEY, ProductCode NCHAR(50) NOT NULL, ProductName NCHAR(250) NOT NULL, SubCategoryID INT NOT NULL, Description NVARCHAR(MAX), CostPrice DECIMAL(18,2) NOT NULL, SellingPrice DECIMAL(18,2) NOT NULL, Discount DECIMAL(18,2) NOT NULL, VAT DECIMAL(18,2) NOT NULL, Barcode NCHAR(50), ReorderPoint INT NOT NULL, OpeningStock INT NOT NULL);
IF OBJECT_ID('dbo.Payment') IS NULL CREATE TABLE dbo.Payment (T_ID INT PRIMARY KEY, TransactionID NCHAR(30) NOT NULL, Date DATETIME NOT NULL, PaymentMode NCHAR(150) NOT NULL, SupplierID INT NOT NULL, Amount DECIMAL(18,2) NOT NULL, Remarks NVARCHAR(MAX));
DELETE FROM dbo.Product; DELETE FROM dbo.Payment;
INSERT INTO dbo.Product VALUES (1, N'P1', N'Panadol', 3, NULL, 10, 15, 0, 0, N'6221', 5, 20);")
        ' The table adapters take their connection from this setting, so it must be set before any
        ' adapter is constructed.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", cs)

        Dim product = New SIS_DBDataSet2TableAdapters.ProductTableAdapter().GetData().Single()
        ' ProductName and Barcode are NCHAR columns, which come back padded with spaces to their
        ' fixed width, hence the Trim.
        Assert.Equal("Panadol", product.ProductName.Trim())
        Assert.Equal("6221", product.Barcode.Trim())
        Assert.True(product.IsDescriptionNull())
        Assert.Equal(20, New SIS_DBDataSetTableAdapters.ProductTableAdapter().GetData().Single().OpeningStock)

        Dim ds As New SIS_DBDataSet1()
        ' With constraint checking off, the new typed row can be added to Payment without the
        ' DataSet validating it.
        ds.EnforceConstraints = False
        Dim payment = CType(ds.Payment.NewRow(), SIS_DBDataSet1.PaymentRow)
        payment.T_ID = 7 : payment.TransactionID = "TR7" : payment._Date = New Date(2025, 3, 1)
        payment.PaymentMode = "Cash" : payment.SupplierID = 2 : payment.Amount = 250D
        ds.Payment.Rows.Add(payment)
        Dim adapter As New SIS_DBDataSet1TableAdapters.PaymentTableAdapter()
        ' Update inserts the single added row and returns 1; Remarks was never assigned, so it is
        ' stored as NULL.
        Assert.Equal(1, adapter.Update(ds))
        Dim saved = adapter.GetData().Single()
        Assert.Equal(250D, saved.Amount)
        Assert.True(saved.IsRemarksNull())
    End Sub
End Class
