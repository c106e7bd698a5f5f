''' <summary>
''' Sales transactions (TransactionType = Sell) of ReportDate: memo, customer, sale amount (Due) and
''' money received (Deposit), both summed.
''' </summary>
Public Class DaySummary
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
