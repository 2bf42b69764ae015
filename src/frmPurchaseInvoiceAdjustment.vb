' Designer-side part of a Windows form that declares the item grid's text columns, holds the
' current invoice info and a shared case-insensitive cache, and releases designer components on
' dispose.
Imports System.Collections.Generic
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmPurchaseInvoiceAdjustment
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents colItemQty As DataGridViewTextBoxColumn
    Friend WithEvents colItemUnit As DataGridViewTextBoxColumn
    Friend WithEvents colItemPrice As DataGridViewTextBoxColumn
    Friend WithEvents colItemBaseAmount As DataGridViewTextBoxColumn
    Friend WithEvents colItemDiscountPer As DataGridViewTextBoxColumn
    Friend WithEvents colItemDiscountAmount As DataGridViewTextBoxColumn
    Friend WithEvents colItemVATPer As DataGridViewTextBoxColumn
    Friend WithEvents colItemVATAmount As DataGridViewTextBoxColumn
    Friend WithEvents colItemLineTotal As DataGridViewTextBoxColumn

    Private _currentInvoiceInfo As PurchaseAdjustmentInvoiceInfo

    ''' <summary>
    ''' Shared by every instance of the form, so entries last for the process; keys compare
    ''' ordinally ignoring case, so "Qty" and "QTY" map to one entry.
    ''' </summary>
    Private Shared ReadOnly _columnExistsCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False, managed components are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
