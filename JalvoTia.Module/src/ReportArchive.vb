Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Log entry of a payment receipt saved as PDF: which transaction, where the file is, for whom.
''' </summary>
<DefaultClassOptions()>
Public Class ReportArchive
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Nothing is set for a new entry, so GenerationDate keeps the default Date value until a
    ''' caller assigns it.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _generationDate As Date
    Public Property GenerationDate() As Date
        Get
            Return _generationDate
        End Get
        Set(ByVal value As Date)
            ' SetPropertyValue stores the value and raises the change notification only when it
            ' differs from the current one, which marks the entry modified for the next commit.
            SetPropertyValue("GenerationDate", _generationDate, value)
        End Set
    End Property

    Private _transactionID As String
    ''' <summary>
    ''' Holds up to 100 characters; a Transaction ID such as T0000042 takes 8.
    ''' </summary>
    <Size(100)>
    Public Property TransactionID() As String
        Get
            Return _transactionID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("TransactionID", _transactionID, value)
        End Set
    End Property

    Private _fileLocation As String
    ''' <summary>
    ''' Size -1 maps to a column of unlimited length, so a long file path is not cut.
    ''' </summary>
    <Size(-1)>
    Public Property FileLocation() As String
        Get
            Return _fileLocation
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FileLocation", _fileLocation, value)
        End Set
    End Property

    Private _customer As Customer
    ''' <summary>
    ''' XPO pairs this end with Customer's collection through this exact name, so both sides must
    ''' keep the same string.
    ''' </summary>
    <Association("Customer-ReportArchives")>
    Public Property Customer() As Customer
        Get
            Return _customer
        End Get
        Set(ByVal value As Customer)
            SetPropertyValue("Customer", _customer, value)
        End Set
    End Property
End Class
