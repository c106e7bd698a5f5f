''' <summary>
''' Top-level name for the sell invoice status used in criteria outside SellInvoice. The value
''' must equal the stored SellInvoice.invoicestatus: Delivered is Completed (2), the status whose
''' lines leave stock.
''' </summary>
Public Enum InvoiceStatus
    Delivered = 2
End Enum
