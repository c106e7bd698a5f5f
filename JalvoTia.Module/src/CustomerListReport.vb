' A domain component that carries one row of customer data: name, ID, order quantity and order
' total. It is keyed by a Guid made for each instance. Its lifecycle hooks are empty, and no
' member raises PropertyChanged by itself.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class CustomerListReport
    Implements IXafEntityObject
    Implements INotifyPropertyChanged
    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    ''' <summary>
    ''' These four are public fields, not properties, so assigning them runs no code and raises no
    ''' change notification.
    ''' </summary>
    Public CustomerName As String
    Public CustomerID As String
    ''' <summary>
    ''' Quantity is a Double, so fractional quantities are accepted, while the total uses Decimal
    ''' for exact money arithmetic.
    ''' </summary>
    Public OrderQuantity As Double
    Public ordertotal As Decimal

    Private Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


    Private Sub Init() Implements IXafEntityObject.OnCreated

    End Sub
    Private Sub Load() Implements IXafEntityObject.OnLoaded

    End Sub
    Private Sub Save() Implements IXafEntityObject.OnSaving

    End Sub
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

End Class
