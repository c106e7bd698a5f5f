''' <summary>
''' Return to dealer memo: memo, dealer, date, the returned lines (product, quantity, rate, total),
''' then the memo's discount, total and received amount.
''' </summary>
Public Class ReturnToDealerReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
