' Holds an in-memory sell rate and LPR pair as an XAF domain component, with no database table
' behind it. Each instance gets a fresh Guid key when constructed, and that key is how XAF tells
' instances apart. The entity lifecycle hooks are present only to satisfy IXafEntityObject and do
' nothing.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent> _
Public Class NonPersistentSellRate
    Implements IXafEntityObject
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' CallerMemberName makes the compiler pass the calling property's name, so a setter can call
    ''' OnPropertyChanged() with no argument.
    ''' </summary>
    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private _Oid As Guid

    ''' <summary>
    ''' The Key attribute marks Oid as the identifier XAF uses for this non-persistent object.
    ''' Browsable(False) keeps it out of views.
    ''' </summary>
    <DevExpress.ExpressApp.Data.Key, Browsable(False)> _
    Public Property Oid As Guid
        Get
            Return _Oid
        End Get
        Set(ByVal value As Guid)
            _Oid = value
        End Set
    End Property

    Public Property SellRate As Decimal

    Public Property LPR As Decimal


    ''' <summary>
    ''' Generating the key here gives every instance a distinct Oid from the start.
    ''' </summary>
    Public Sub New()
        Oid = Guid.NewGuid()
    End Sub

    ''' <summary>
    ''' Empty bodies: creation, loading and saving need no extra work for this object.
    ''' </summary>
    Private Sub IXafEntityObject_OnCreated() Implements IXafEntityObject.OnCreated
    End Sub

    Private Sub IXafEntityObject_OnLoaded() Implements IXafEntityObject.OnLoaded
    End Sub

    Private Sub IXafEntityObject_OnSaving() Implements IXafEntityObject.OnSaving
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
