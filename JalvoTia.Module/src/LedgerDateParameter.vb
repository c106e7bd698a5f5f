' A domain component that holds a date range. It has a Guid key and links to an IObjectSpace
' through IObjectSpaceLink. Here the ObjectSpace property is public, so outside code can read or
' replace the stored space as well as XAF. The hooks are empty, and the dates raise no change
' notification.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class LedgerDateParameter
    Implements IXafEntityObject, INotifyPropertyChanged, IObjectSpaceLink
    Private _objectSpace As IObjectSpace
    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    ''' <summary>
    ''' Nothing ties the two dates together. EndDate may come before StartDate, and both hold
    ''' Date.MinValue until they are assigned.
    ''' </summary>
    Public Property StartDate As Date
    Public Property EndDate As Date

    Private Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
    Property ObjectSpace As IObjectSpace Implements IObjectSpaceLink.ObjectSpace
        Get
            Return _objectSpace
        End Get
        Set(value As IObjectSpace)
            _objectSpace = value
        End Set
    End Property

    Private Sub Init() Implements IXafEntityObject.OnCreated
    End Sub
    Private Sub Load() Implements IXafEntityObject.OnLoaded
    End Sub
    Private Sub Save() Implements IXafEntityObject.OnSaving
    End Sub
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
