''' <summary>
''' Day close records from StartDate to EndDate (whole days): sales, received, expense and approx.
''' profit per day, each summed.
''' </summary>
Public Class MonthClosingReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
