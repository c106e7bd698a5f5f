' A plain class (not an XPO persistent object) for a concession entry with a date, amount,
' description and referrer. XAF treats it as a domain component through IXafEntityObject and
' IObjectSpaceLink. ID is hidden from the UI.
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Win
<DomainComponent>
<DefaultClassOptions>
Public Class Concession
    Implements IXafEntityObject, IObjectSpaceLink, INotifyPropertyChanged
    Private objectSpaceValue As IObjectSpace
    Public Sub New()
    End Sub
    <Browsable(False)>
    Public Property ID As Int32

    Public Property ConcessionDate As Date

    Public Property ConcessionAmount As Decimal

    Public Property Description As String

    Public Property ReferredBy As String

    ''' <summary>
    ''' XAF calls these three hooks when the object is created, loaded and about to be saved.
    ''' </summary>
    Private Sub OnCreated() Implements IXafEntityObject.OnCreated

    End Sub

    Private Sub OnLoaded() Implements IXafEntityObject.OnLoaded

    End Sub

    Private Sub OnSaving() Implements IXafEntityObject.OnSaving

    End Sub

    ''' <summary>
    ''' Implemented privately, so the object space that XAF assigns can be reached only through an
    ''' IObjectSpaceLink reference.
    ''' </summary>
    Private Property ObjectSpace() As IObjectSpace Implements IObjectSpaceLink.ObjectSpace
        Get
            Return objectSpaceValue
        End Get
        Set(value As IObjectSpace)
            objectSpaceValue = value
        End Set
    End Property


    ''' <summary>
    ''' Listeners are notified only when this is called; the auto-implemented properties above do
    ''' not call it.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
