''' <summary>
''' Transactions of customers: date, customer, summary, debit (Due) and credit (Deposit), with both
''' summed.
''' </summary>
Public Class CustomerLedger
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
