''' <summary>
''' INI [ShiftClose] values 0-2: allow, warn before closing, or block closing while such invoices
''' exist.
''' </summary>
Public Enum ShiftClosePendingInvoiceMode
    Allow = 0
    Warn = 1
    Block = 2
End Enum
