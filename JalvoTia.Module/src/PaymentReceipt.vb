''' <summary>
''' Short payment receipt ("PaymentReceiptPart"): transaction id, date, party and summary, and
''' the amounts received (Deposit) and paid out (Due).
''' </summary>
Public Class PaymentReceipt
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
