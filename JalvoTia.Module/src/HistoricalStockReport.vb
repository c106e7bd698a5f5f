''' <summary>
''' Stock snapshot of the day close of ReportDate (HistoricalStockData): product, stock, LPR and
''' stock value, with the stock value summed.
''' </summary>
Public Class HistoricalStockReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
