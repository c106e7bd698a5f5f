' A domain component that holds one product tag string and is identified by a Guid made when each
' instance is built. Its IXafEntityObject hooks are empty. Assigning ProductTag runs no code,
' because the auto-property never calls OnPropertyChanged.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class CollectProductTag
    Implements IXafEntityObject
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Key makes Oid the object's identity in XAF, and Browsable(False) hides it from generated
    ''' views. The initializer gives each new instance its own value.
    ''' </summary>
    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    Public Property ProductTag As String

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
