Imports System.ComponentModel
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC

''' <summary>
''' Non-persistent row of a barcode label report, filled in memory and never stored.
''' </summary>
<DomainComponent>
Public Class ProductLabel

    ''' <summary>
    ''' A new Guid per instance keeps row keys distinct; hidden from views.
    ''' </summary>
    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    Public Property ProductName As String
    Public Property SellRate As Decimal
    Public Property ProductID As String
    Public Property BarCodeID As String
End Class
