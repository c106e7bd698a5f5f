Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A marketing person an invoice can be credited to.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("OfficerName")>
Public Class MarketingOfficer
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs only when a new officer is created, not when one is loaded; no defaults are set.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _officerName As String
    ''' <summary>
    ''' Size(100) limits the stored name to 100 characters.
    ''' </summary>
    <Size(100)>
    Public Property OfficerName() As String
        Get
            Return _officerName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("OfficerName", _officerName, value)
        End Set
    End Property

    ''' <summary>
    ''' Many side of the link: SellInvoice holds a reference under the same association name, and
    ''' this collection lists the invoices pointing here, loaded on first access.
    ''' </summary>
    <Association("MarketingOfficer-SellInvoices")>
    Public ReadOnly Property SellInvoices() As XPCollection(Of SellInvoice)
        Get
            Return GetCollection(Of SellInvoice)("SellInvoices")
        End Get
    End Property
End Class
