Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Products a customer brings back. The customer is credited with Total; Deposit is the part
''' refunded in cash at once. What is not refunded (Total - Deposit) can be set against a new
''' invoice, which then carries this return.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("MemoID")>
Public Class ProductReturn
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Books the return: the total is credited to the customer (OptionalDeposit) and each refund
    ''' line is paid out of its ledger (AmountDebit). Customer must be set.
    ''' </summary>
    Public Sub createtransaction()
        Transaction = New Transaction(Session)
        Transaction.TransactionDate = ReturnDate
        Transaction.TransactionType = Transaction.trtype.ProductReturn
        Transaction.TransactionSummary = "Return from " & Customer.BuyerName & " MemoID " & MemoID
        Transaction.Customer = Customer

        If ModeOfPaymentInvoices.Count = 0 Then
            ' Without refund lines, a Deposit is paid out of the counter's default cash ledger,
            ' or else the ledger named "Cash". No line is booked for a return with no refund.
            If Deposit <> 0 Then
                Dim refund As New ModeOfPayment(Session)
                Dim defaultcash As AccountLedger = Nothing
                If Transaction.Employee IsNot Nothing Then
                    defaultcash = GetDefaultCash.returndefaultcash(Transaction.Employee.Counter)
                End If
                If defaultcash IsNot Nothing Then
                    refund.AccountLedger = defaultcash
                Else
                    refund.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
                End If
                refund.AmountDebit = Deposit
                refund.Details = "Product Return: " & MemoID
                Transaction.ModeOfPayments.Add(refund)
            End If
        Else
            For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                Dim refund As New ModeOfPayment(Session)
                refund.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                refund.AmountDebit = mpi.Amount
                refund.Details = mpi.Details
                Transaction.ModeOfPayments.Add(refund)
            Next
        End If

        Transaction.OptionalDeposit = Total
        Transaction.ProductReturn = Me
        Transaction.Synced = True
        Transaction.Save()
    End Sub

    ''' <summary>
    ''' Only the outermost save rebuilds the transaction, and never for a deleted return, so it
    ''' always matches the current lines and refunds.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        Dim objectLayer = TryCast(Session.ObjectLayer, SessionObjectLayer)
        If objectLayer Is Nothing OrElse objectLayer.ParentSession Is Nothing Then
            If Not (TypeOf Session Is NestedUnitOfWork) AndAlso Not IsDeleted Then
                If Transaction IsNot Nothing Then Transaction.Delete()
                createtransaction()
            End If
        End If
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Stored as UTC shifted by a fixed six hours, like the return lines.
        ReturnDate = DateTime.UtcNow.AddHours(6)
        Deposit = 0
        ProductReturnSynced = False
        If SecuritySystem.CurrentUserId IsNot Nothing Then
            Dim currentEmployee As Employee = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
            If currentEmployee IsNot Nothing Then
                WareHouseName = currentEmployee.WarehouseName
            End If
        End If
    End Sub

    Private _returnDate As DateTime
    Public Property ReturnDate() As DateTime
        Get
            Return _returnDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ReturnDate", _returnDate, value)
            ' An edited date is copied to every line, which the day close reads by date.
            If Not IsLoading AndAlso Not IsSaving Then
                For Each line As ProductReturnLines In ProductReturnLines
                    line.ReturnDate = ReturnDate
                Next
            End If
        End Set
    End Property

    Private _customer As Customer
    <Association("ProductReturns-Customer")>
    Public Property Customer() As Customer
        Get
            Return _customer
        End Get
        Set(ByVal value As Customer)
            SetPropertyValue("Customer", _customer, value)
        End Set
    End Property

    Private _memoID As String
    ''' <summary>
    ''' The memo of the invoice the products came from.
    ''' </summary>
    <Size(100)>
    Public Property MemoID() As String
        Get
            Return _memoID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("MemoID", _memoID, value)
        End Set
    End Property

    <Association("ProductReturn-ProductReturnLiness"), Aggregated()>
    Public ReadOnly Property ProductReturnLines() As XPCollection(Of ProductReturnLines)
        Get
            Return GetCollection(Of ProductReturnLines)("ProductReturnLines")
        End Get
    End Property

    ''' <summary>
    ''' Example: lines of 400 and 100 with Discount 50 give 450.
    ''' </summary>
    <PersistentAlias("ProductReturnLines.SUM(Total)-Discount")>
    Public ReadOnly Property Total() As Double
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property

    Private _discount As Double
    <ImmediatePostData()>
    Public Property Discount() As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Discount", _discount, value)
        End Set
    End Property

    Private _specialCustomerDiscount As Nullable(Of Double)
    ''' <summary>
    ''' The invoice's special discount percentage, taken back from the returned value the same way
    ''' the invoice applied it. Example: lines of 500 at 5% give a Discount of 25.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property SpecialCustomerDiscount() As Nullable(Of Double)
        Get
            Return _specialCustomerDiscount
        End Get
        Set(ByVal value As Nullable(Of Double))
            SetPropertyValue("SpecialCustomerDiscount", _specialCustomerDiscount, value)
            If Not IsLoading AndAlso Not IsSaving Then
                If value.HasValue Then
                    Dim linestotal As Double = Total + Discount
                    Discount = Math.Round(linestotal * value.Value / 100)
                End If
            End If
        End Set
    End Property

    Private _deposit As Double
    Public Property Deposit() As Double
        Get
            Return _deposit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Deposit", _deposit, value)
        End Set
    End Property

    ''' <summary>
    ''' Sets Deposit to the sum of the refund lines, writing the field directly. The change is
    ''' raised only when forcechange is True.
    ''' </summary>
    Public Sub updatedeposit(ByVal forcechange As Boolean)
        Dim previousdeposit As Nullable(Of Decimal) = _deposit
        _deposit = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange Then
            OnChanged("Deposit", previousdeposit, _deposit)
        End If
    End Sub

    <Association("ProductReturn-ModeOfPaymentInvoices"), Aggregated()>
    Public ReadOnly Property ModeOfPaymentInvoices() As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)("ModeOfPaymentInvoices")
        End Get
    End Property

    Private _wareHouseName As Warehouse
    ''' <summary>
    ''' The warehouse the products go back into; Warehouse is the same value for reports.
    ''' </summary>
    Public Property WareHouseName() As Warehouse
        Get
            Return _wareHouseName
        End Get
        Set(ByVal value As Warehouse)
            SetPropertyValue("WareHouseName", _wareHouseName, value)
        End Set
    End Property

    <PersistentAlias("WareHouseName")>
    Public ReadOnly Property Warehouse() As Warehouse
        Get
            Return WareHouseName
        End Get
    End Property

    Private _notes As String
    <Size(200)>
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Notes", _notes, value)
        End Set
    End Property

    Private _transaction As Transaction
    <Aggregated()>
    Public Property Transaction() As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            SetPropertyValue("Transaction", _transaction, value)
        End Set
    End Property

    Private _productReturnSynced As Boolean
    <VisibleInDetailView(False)>
    Public Property ProductReturnSynced() As Boolean
        Get
            Return _productReturnSynced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ProductReturnSynced", _productReturnSynced, value)
        End Set
    End Property
End Class
