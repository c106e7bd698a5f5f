''' <summary>
''' Every transaction of ReportDate: time, type, summary, debit (Due) and credit (Deposit), with
''' debit and credit summed.
''' </summary>
Public Class DailyTransaction
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
