' A domain component that carries one sub-department's sales and purchase totals. It is keyed by a
' Guid made for each instance. Setting a property raises no PropertyChanged, since the
' auto-properties never call OnPropertyChanged, and the lifecycle hooks do nothing.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class SubDeptSalePurchaseRec
    Implements IXafEntityObject
    Implements INotifyPropertyChanged
    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    Public Property SubDeptName As String
    ''' <summary>
    ''' Decimal cannot hold Nothing, so a new instance reports 0 for both amounts until they are
    ''' assigned. An amount that was never set cannot be told apart from a real zero.
    ''' </summary>
    Public Property SalesAmount As Decimal
    Public Property PurchaseAmount As Decimal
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
