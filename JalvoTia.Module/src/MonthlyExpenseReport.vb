''' <summary>
''' Expenses (PettyCash) from StartDate to EndDate (whole days): date, expense head, subject and
''' amount, with the amount summed.
''' </summary>
Public Class MonthlyExpenseReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
