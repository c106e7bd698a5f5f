''' <summary>
''' Cash flow from the day-close ledger states (DailyLedgerState) from StartDate to EndDate: date,
''' ledger, opening, in, out and closing balance; in and out summed. The per-employee states of
''' UniversalCIH ledgers are left out, their master state is listed.
''' </summary>
Public Class CashFlowReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
