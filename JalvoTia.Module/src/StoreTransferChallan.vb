''' <summary>
''' Transfer challan: challan id, from and to store, date, then the transferred products with the
''' quantity summed.
''' </summary>
Public Class StoreTransferChallan
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
