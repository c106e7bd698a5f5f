' Records a security deposit amount for a Customer, with the date it was received and whether and
' when it was processed. New records start dated today and unprocessed. Nothing in this class
' changes HasProcessed or ProcessDate after construction.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System
Imports System.ComponentModel.DataAnnotations

<DefaultClassOptions>
Public Class SecurityMoney
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Today is the local date with no time part.
        SecurityMoneyDate = Today
        ' Set explicitly, although False is already a Boolean's default.
        HasProcessed = False
    End Sub

    Private _securityMoneyDate As Date
    Public Property SecurityMoneyDate() As Date
        Get
            Return _securityMoneyDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("SecurityMoneyDate", _securityMoneyDate, value)
        End Set
    End Property

    Private _amount As Decimal
    Public Property Amount() As Decimal
        Get
            Return _amount
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("Amount", _amount, value)
        End Set
    End Property

    Private _hasProcessed As Boolean
    Public Property HasProcessed() As Boolean
        Get
            Return _hasProcessed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("HasProcessed", _hasProcessed, value)
        End Set
    End Property

    ''' <summary>
    ''' Not set at construction, so it holds Date.MinValue until it is assigned.
    ''' </summary>
    Private _processDate As Date
    Public Property ProcessDate() As Date
        Get
            Return _processDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ProcessDate", _processDate, value)
        End Set
    End Property

    Private _customer As Customer
    ''' <summary>
    ''' Links each deposit into the customer's SecurityMoneys collection through this association.
    ''' </summary>
    <Association("Customer-SecurityMoneys")>
    Public Property Customer() As Customer
        Get
            Return _customer
        End Get
        Set(ByVal value As Customer)
            SetPropertyValue("Customer", _customer, value)
        End Set
    End Property

End Class
