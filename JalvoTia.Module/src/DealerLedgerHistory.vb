''' <summary>
''' Ledger of a dealer (DealerController previews it with [Oid] = the dealer): name, mobile and
''' FinalStand, then the dealer's transactions with debit (Due) and credit (Deposit) summed.
''' </summary>
Public Class DealerLedgerHistory
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
