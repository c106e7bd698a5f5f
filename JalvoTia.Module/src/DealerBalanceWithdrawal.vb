' A domain component that records a dealer balance withdrawal: date, amount, target ledger and an
' optional description. RuleRequiredField on three members lets XAF validation reject the object
' when they are empty. Through IObjectSpaceLink the framework hands it an IObjectSpace, which is
' kept in _objectSpace and returned unchanged. The creation, load and save hooks do nothing.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class DealerBalanceWithdrawal : Implements IXafEntityObject, IObjectSpaceLink, INotifyPropertyChanged
    Private _objectSpace As IObjectSpace
    ''' <summary>
    ''' ID is hidden from views. It has no Key attribute and no initializer, so each new instance
    ''' starts at 0.
    ''' </summary>
    <Browsable(False)>
    Public Property ID As Integer
    <RuleRequiredField>
    Public Property WithdrawalDate As Date
    <RuleRequiredField>
    Public Property Amount As Decimal
    ''' <summary>
    ''' AccountLedger is a reference, so an unassigned value stays Nothing, which the required rule
    ''' reports.
    ''' </summary>
    <RuleRequiredField>
    Public Property AccountLedger As AccountLedger
    Public Property Description As String
    Private Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
    Public Sub New()
    End Sub
    ''' <summary>
    ''' This is a Private explicit implementation: XAF reaches it through the IObjectSpaceLink
    ''' interface, while code using the class type cannot call it by name.
    ''' </summary>
    Private Property ObjectSpace As IObjectSpace Implements IObjectSpaceLink.ObjectSpace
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
