''' <summary>
''' Day close record of ReportDate: the DailyRecord totals, then the ledger states of the day
''' (ledger, employee, opening, in, out, closing).
''' </summary>
Public Class DayClosingReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
