' Describes a withdrawal of an amount from an account ledger on a given date, as a non-persistent
' XAF domain component with required-field rules on date, amount and ledger. Its values are plain
' auto-properties, and the IXafEntityObject hooks are empty, so nothing is set or checked on
' creation, load or save.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class BalanceWithdrawal
    Implements IXafEntityObject, IObjectSpaceLink, INotifyPropertyChanged

    Private objectSpaceValue As IObjectSpace

    Public Sub New()
    End Sub

    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    <Browsable(False)>
    Public Property ID As Integer

    <RuleRequiredField>
    Public Property WithdrawalDate As DateTime

    <RuleRequiredField>
    Public Property Amount As Decimal

    <RuleRequiredField>
    Public Property AccountLedger As AccountLedger

    Public Property Description As String

    Private Sub OnCreated() Implements IXafEntityObject.OnCreated
    End Sub

    Private Sub OnLoaded() Implements IXafEntityObject.OnLoaded
    End Sub

    Private Sub OnSaving() Implements IXafEntityObject.OnSaving
    End Sub

    ''' <summary>
    ''' Keeps whatever object space XAF assigns through IObjectSpaceLink.
    ''' </summary>
    Private Property ObjectSpace As IObjectSpace Implements IObjectSpaceLink.ObjectSpace
        Get
            Return objectSpaceValue
        End Get
        Set(ByVal value As IObjectSpace)
            objectSpaceValue = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
