' Declares one part of a Windows Forms class: private fields for three tab pages with their date
' pickers, buttons, labels, grids and detail boxes, plus product, order-history, settings, token
' and busy state, and a Dispose override that releases the component container.
Imports Newtonsoft.Json.Linq
Imports System.Drawing.Printing
Imports System.Net.Http
Imports Sales_and_Inventory_System.AumetBulkOrderApiService
Imports System.ComponentModel

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmAumetOnlineOrder
    Inherits System.Windows.Forms.Form

#Region "Designer Fields"

    ''' <summary>
    ''' Container of designer-created components; Dispose releases it, and only when managed
    ''' disposal is requested.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private _advancedAumetTabsInitialized As Boolean
    Private _loadingSentBulkOrderItems As Boolean
    Private _loadingPharmacyOrderDetails As Boolean
    Private tabSentBulkOrders As TabPage
    Private tabAumetProducts As TabPage
    Private tabPharmacyOrders As TabPage
    Private dtpSentOrdersFrom As DateTimePicker
    Private dtpSentOrdersTo As DateTimePicker
    Private btnLoadSentBulkOrders As Button
    Private btnConfirmSelectedBulkOrder As Button
    Private lblSentBulkOrdersCount As Label
    Private dgvSentBulkOrders As DataGridView
    Private dgvSentBulkOrderItems As DataGridView
    Private txtSentBulkOrderDetails As TextBox
    Private txtAumetSearch As TextBox
    Private btnSearchAumetProducts As Button
    Private lblAumetProductsCount As Label
    Private dgvAumetProducts As DataGridView
    Private txtAumetProductDetails As TextBox
    Private btnLoadPharmacyOrders As Button
    Private lblPharmacyOrdersCount As Label
    Private dgvPharmacyOrders As DataGridView
    Private dgvPharmacyOrderItems As DataGridView
    Private txtPharmacyOrderDetails As TextBox

    ''' <summary>
    ''' ReadOnly fixes these references after construction, though the list's contents can still
    ''' change.
    ''' </summary>
    Private ReadOnly _products As List(Of AumetBulkOrderProductInfo)
    Private ReadOnly _roundRequiredQtyUp As Boolean
    Private _orderHistory As List(Of AumetOrderTrackingInfo)
    Private _settings As AumetOnlineOrderSettings
    Private _bearerToken As String
    Private _isBusy As Boolean

#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally ensures the base form is disposed even if disposing the container throws.
        Try
            ' When disposing is False, only the base class runs, and the container is left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
