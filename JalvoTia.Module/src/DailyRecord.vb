Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' The figures of one closed day. The day close fills every value; closing the same day again
''' deletes the record, with its ledger states and stock rows, and builds a new one.
''' </summary>
<DefaultClassOptions()>
Public Class DailyRecord
    Inherits BaseObject

    ''' <summary>
    ''' The session owns the record, and ledger states or stock rows added to its collections must
    ''' belong to the same session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Called only for a newly created record, not for one loaded from the database; nothing is
    ''' defaulted, so counts and totals start at zero and RecordDate at Date.MinValue until
    ''' assigned.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Nothing in this class keeps RecordDate unique or strips its time part; any
    ''' one-record-per-day rule rests on the code that creates records.
    ''' </summary>
    Private _recordDate As Date
    Public Property RecordDate() As Date
        Get
            Return _recordDate
        End Get
        Set(ByVal value As Date)
            ' SetPropertyValue marks the record modified and raises change notification only when
            ' the new value differs from the stored one.
            SetPropertyValue("RecordDate", _recordDate, value)
        End Set
    End Property

    ''' <summary>
    ''' Integer counts start at 0 on a new record, the same as a day with nothing recorded, so an
    ''' unfilled count cannot be told apart from a real zero.
    ''' </summary>
    Private _totalCustomerServed As Integer
    Public Property TotalCustomerServed() As Integer
        Get
            Return _totalCustomerServed
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("TotalCustomerServed", _totalCustomerServed, value)
        End Set
    End Property

    Private _customerRegistration As Integer
    Public Property CustomerRegistration() As Integer
        Get
            Return _customerRegistration
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("CustomerRegistration", _customerRegistration, value)
        End Set
    End Property

    ''' <summary>
    ''' Each total is stored as given and none is computed from another here; for example TotalDue
    ''' is not derived as InvoiceTotal minus TotalDepositFromInvoice, so a report shows exactly what
    ''' was written.
    ''' </summary>
    Private _invoiceTotal As Decimal
    Public Property InvoiceTotal() As Decimal
        Get
            Return _invoiceTotal
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("InvoiceTotal", _invoiceTotal, value)
        End Set
    End Property

    Private _totalDepositFromInvoice As Decimal
    Public Property TotalDepositFromInvoice() As Decimal
        Get
            Return _totalDepositFromInvoice
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalDepositFromInvoice", _totalDepositFromInvoice, value)
        End Set
    End Property

    Private _totalApprProfit As Decimal
    Public Property TotalApprProfit() As Decimal
        Get
            Return _totalApprProfit
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalApprProfit", _totalApprProfit, value)
        End Set
    End Property

    Private _totalDue As Decimal
    Public Property TotalDue() As Decimal
        Get
            Return _totalDue
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalDue", _totalDue, value)
        End Set
    End Property

    Private _totalCustomerPayment As Decimal
    Public Property TotalCustomerPayment() As Decimal
        Get
            Return _totalCustomerPayment
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalCustomerPayment", _totalCustomerPayment, value)
        End Set
    End Property

    Private _totalDealerPayment As Decimal
    Public Property TotalDealerPayment() As Decimal
        Get
            Return _totalDealerPayment
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalDealerPayment", _totalDealerPayment, value)
        End Set
    End Property

    Private _totalAdvanceBooking As Decimal
    Public Property TotalAdvanceBooking() As Decimal
        Get
            Return _totalAdvanceBooking
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalAdvanceBooking", _totalAdvanceBooking, value)
        End Set
    End Property

    Private _totalExpense As Decimal
    Public Property TotalExpense() As Decimal
        Get
            Return _totalExpense
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalExpense", _totalExpense, value)
        End Set
    End Property

    Private _totalPurchaseValue As Decimal
    Public Property TotalPurchaseValue() As Decimal
        Get
            Return _totalPurchaseValue
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalPurchaseValue", _totalPurchaseValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored beside the StockData rows but not summed from them here; if those rows change after
    ''' the close, this figure does not follow.
    ''' </summary>
    Private _totalStockValue As Decimal
    Public Property TotalStockValue() As Decimal
        Get
            Return _totalStockValue
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalStockValue", _totalStockValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated makes each DailyLedgerState part of this record, so deleting the record deletes
    ''' them; the DailyLedgerState side carries the same association name.
    ''' </summary>
    <Association("DailyRecord-DailyLedgerStates"), Aggregated()>
    Public ReadOnly Property LedgerState() As XPCollection(Of DailyLedgerState)
        Get
            Return GetCollection(Of DailyLedgerState)("LedgerState")
        End Get
    End Property

    ''' <summary>
    ''' Same ownership for the stock snapshot rows; the XPCollection loads them from the session on
    ''' first access.
    ''' </summary>
    <Association("DailyRecord-StockData"), Aggregated()>
    Public ReadOnly Property StockData() As XPCollection(Of HistoricalStockData)
        Get
            Return GetCollection(Of HistoricalStockData)("StockData")
        End Get
    End Property
End Class
