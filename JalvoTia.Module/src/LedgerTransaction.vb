' A domain component that represents one ledger statement line: date, details, debit, credit,
' running balance, the balance before the line, and the ledger name. It is keyed by a Guid made
' for each instance. Every value is a plain auto-property, so whatever fills these rows must
' compute Balance and PreviousBalance; no member here derives them.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

<DomainComponent>
Public Class LedgerTransaction
    Implements IXafEntityObject
    Implements INotifyPropertyChanged

    <Browsable(False), Key>
    Public Property Oid As Guid = Guid.NewGuid

    Public Property TransactionDate As Date
    Public Property TransactionDetails As String
    ''' <summary>
    ''' Decimal avoids binary rounding on amounts. The class checks nothing, so it accepts negative
    ''' values and rows where Debit and Credit are both set.
    ''' </summary>
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property Balance As Decimal
    Public Property PreviousBalance As Decimal
    Public Property LedgerName As String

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
