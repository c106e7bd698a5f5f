''' <summary>
''' Per customer: name and mobile, then the customer's sell invoices (date, memo, total, due) with
''' total and due summed.
''' </summary>
Public Class SingleBuyerTransaction
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
