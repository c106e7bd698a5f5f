''' <summary>
''' Plain in-memory row carrying the same product, rate and movement-total fields as
''' HistoricalStockData, with Quantity in place of InStock. It has no session, change tracking or
''' persistence.
''' </summary>
Public Class TempHistoryStock
    Public Property ProdID As Integer
    Public Property ProductName As String
    Public Property Quantity As Double
    Public Property LPR As Decimal
    Public Property SellRate As Decimal
    Public Property TotalIn As Double
    Public Property TotalOut As Double
    Public Property TotalReturn As Double
    Public Property TotalReturntoDealer As Double
    Public Property TotalWastage As Double
    Public Property TotalStockAdjustment As Double
End Class
