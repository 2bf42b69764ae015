Partial Class frmAumetOnlineOrder
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label

    Friend WithEvents tabMain As System.Windows.Forms.TabControl

    Friend WithEvents tabSettings As System.Windows.Forms.TabPage
    Friend WithEvents grpApi As System.Windows.Forms.GroupBox
    Friend WithEvents btnConnectApi As System.Windows.Forms.Button
    Friend WithEvents btnSaveSettings As System.Windows.Forms.Button
    Friend WithEvents txtBaseUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseUrl As System.Windows.Forms.Label
    Friend WithEvents nudCountryId As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCountryId As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents grpPharmacy As System.Windows.Forms.GroupBox
    Friend WithEvents txtPharmacyEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblPharmacyEmail As System.Windows.Forms.Label
    Friend WithEvents txtMobile As System.Windows.Forms.TextBox
    Friend WithEvents lblMobile As System.Windows.Forms.Label
    Friend WithEvents txtPharmacySerial As System.Windows.Forms.TextBox
    Friend WithEvents lblPharmacySerial As System.Windows.Forms.Label
    Friend WithEvents txtPharmacyName As System.Windows.Forms.TextBox
    Friend WithEvents lblPharmacyName As System.Windows.Forms.Label
    Friend WithEvents lblPharmacyIdValue As System.Windows.Forms.Label
    Friend WithEvents lblPharmacyId As System.Windows.Forms.Label

    Friend WithEvents tabDistributors As System.Windows.Forms.TabPage
    Friend WithEvents btnClearDistributors As System.Windows.Forms.Button
    Friend WithEvents btnSelectAllDistributors As System.Windows.Forms.Button
    Friend WithEvents btnLoadDistributors As System.Windows.Forms.Button
    Friend WithEvents lblDistributorHint As System.Windows.Forms.Label
    Friend WithEvents dgvDistributors As System.Windows.Forms.DataGridView
    Friend WithEvents colSelectDistributor As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDistributorId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDistributorName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDistributorCity As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDistributorCoverageAreas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMinOrderValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAverageRate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPartnerDiscount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPriorityScore As System.Windows.Forms.DataGridViewTextBoxColumn

    Friend WithEvents tabOrderStatus As System.Windows.Forms.TabPage
    Friend WithEvents btnSendOrder As System.Windows.Forms.Button
    Friend WithEvents lblProductsCount As System.Windows.Forms.Label
    Friend WithEvents dgvProducts As System.Windows.Forms.DataGridView
    Friend WithEvents colOrderProductCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderProductNameAr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderProductNameEn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderRequiredQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtStatusLog As System.Windows.Forms.TextBox
    Friend WithEvents lblStatusLog As System.Windows.Forms.Label
    Friend WithEvents txtRequestBody As System.Windows.Forms.TextBox
    Friend WithEvents lblRequestBody As System.Windows.Forms.Label

    Friend WithEvents tabOrderTracking As System.Windows.Forms.TabPage
    Friend WithEvents btnCopyTrackingUrl As System.Windows.Forms.Button
    Friend WithEvents btnOpenTrackingUrl As System.Windows.Forms.Button
    Friend WithEvents btnRefreshTracking As System.Windows.Forms.Button
    Friend WithEvents txtTrackingDetails As System.Windows.Forms.TextBox
    Friend WithEvents lblTrackingDetails As System.Windows.Forms.Label
    Friend WithEvents txtTrackingUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblTrackingUrl As System.Windows.Forms.Label
    Friend WithEvents dgvOrderTracking As System.Windows.Forms.DataGridView
    Friend WithEvents colTrackingCreatedAt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrackingStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrackingPharmacyId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrackingProductCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrackingDistributorCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrackingBulkOrderId As System.Windows.Forms.DataGridViewTextBoxColumn

    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
