''' <summary>
''' Customers who bought from StartDate to EndDate (whole days), with the number and the amount of
''' their invoices in that period.
''' </summary>
Public Class CustomerListTimeLine
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
