Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Kind of ledger. "UniversalCIH" ledgers are open to every user and closed per employee;
''' "CounterCIH" ledgers belong to one counter.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("LedgerTypeName")>
Public Class AccountLedgerType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ledgerTypeName As String
    <Size(100)>
    Public Property LedgerTypeName() As String
        Get
            Return _ledgerTypeName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LedgerTypeName", _ledgerTypeName, value)
        End Set
    End Property
End Class
