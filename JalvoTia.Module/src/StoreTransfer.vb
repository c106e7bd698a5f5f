Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Products sent from one warehouse to another. The transfer counts out of TransferFrom and into
''' TransferTo; the receiving side marks it complete.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("ChallanID")>
Public Class StoreTransfer
    Inherits BaseObject

    ''' <summary>
    ''' XPO calls this constructor for new and for loaded objects alike; defaults belong in
    ''' AfterConstruction, which runs only for new ones.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' A new transfer is sent by the signed-in user from that user's warehouse. The challan
    ''' number comes from a per-type sequence: 42 gives C0000042.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The creation moment; nothing here changes it later.
        TransferDate = DateTime.Now
        ' A new transfer starts neither received nor synced.
        TransferComplete = False
        TransferSynced = False
        ' Generate returns the next number of a sequence kept through the data layer and keyed by
        ' the full type name and the given string. The number is taken on construction, so a
        ' transfer that is never saved leaves a gap.
        Dim Id As Integer = DistributedIdGeneratorHelper.Generate(Session.DataLayer, Me.GetType().FullName, "RALLARIXShopManagement")
        ' D7 pads to seven digits; beyond 9999999 the number simply grows longer, still well
        ' within Size 100.
        ChallanID = String.Format("C{0:D7}", Id)
        ' Without a signed-in user, TransferredBy and TransferFrom stay empty.
        If SecuritySystem.CurrentUserId IsNot Nothing Then
            ' Looks up the Employee whose key equals the current user id; if none has that key the
            ' result is Nothing and the warehouse stays unset.
            TransferredBy = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
            If TransferredBy IsNot Nothing Then
                ' The source warehouse defaults to the sender's own WarehouseName; the property
                ' stays editable.
                TransferFrom = TransferredBy.WarehouseName
            End If
        End If
    End Sub

    Private _challanID As String
    <Size(100)>
    Public Property ChallanID() As String
        Get
            Return _challanID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ChallanID", _challanID, value)
        End Set
    End Property

    Private _transferDate As DateTime
    Public Property TransferDate() As DateTime
        Get
            Return _transferDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("TransferDate", _transferDate, value)
        End Set
    End Property

    Private _transferFrom As Warehouse
    Public Property TransferFrom() As Warehouse
        Get
            Return _transferFrom
        End Get
        Set(ByVal value As Warehouse)
            SetPropertyValue("TransferFrom", _transferFrom, value)
        End Set
    End Property

    Private _transferTo As Warehouse
    Public Property TransferTo() As Warehouse
        Get
            Return _transferTo
        End Get
        Set(ByVal value As Warehouse)
            SetPropertyValue("TransferTo", _transferTo, value)
        End Set
    End Property

    Private _transferredBy As Employee
    Public Property TransferredBy() As Employee
        Get
            Return _transferredBy
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue("TransferredBy", _transferredBy, value)
        End Set
    End Property

    Private _receivedBy As Employee
    Public Property ReceivedBy() As Employee
        Get
            Return _receivedBy
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue("ReceivedBy", _receivedBy, value)
        End Set
    End Property

    ''' <summary>
    ''' TransferComplete does not fill this date; it keeps its default until assigned.
    ''' </summary>
    Private _receivedDate As DateTime
    Public Property ReceivedDate() As DateTime
        Get
            Return _receivedDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ReceivedDate", _receivedDate, value)
        End Set
    End Property

    Private _transferComplete As Boolean
    ''' <summary>
    ''' Completing the transfer records the signed-in user as the receiver, unless a receiver is
    ''' already set (a synced copy brings its own).
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property TransferComplete() As Boolean
        Get
            Return _transferComplete
        End Get
        Set(ByVal value As Boolean)
            ' SetPropertyValue returns True only on a real change, so assigning the same value
            ' again does nothing more. While loading or saving, the stored receiver is left
            ' exactly as read.
            If SetPropertyValue("TransferComplete", _transferComplete, value) AndAlso Not IsLoading AndAlso Not IsSaving Then
                ' Only the change to True fills ReceivedBy; clearing the flag keeps the receiver
                ' already recorded.
                If value AndAlso ReceivedBy Is Nothing AndAlso SecuritySystem.CurrentUserId IsNot Nothing Then
                    ReceivedBy = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
                End If
            End If
        End Set
    End Property

    Private _transferSynced As Boolean
    <VisibleInDetailView(False)>
    Public Property TransferSynced() As Boolean
        Get
            Return _transferSynced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("TransferSynced", _transferSynced, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated makes the lines part of the transfer, so deleting the transfer deletes them. The
    ''' name pairs with TransferredProducts.StoreTransferRecord.
    ''' </summary>
    <Association("StoreTransfer-TransferredProductss"), Aggregated()>
    Public ReadOnly Property ProductsTransferred() As XPCollection(Of TransferredProducts)
        Get
            ' Adding a line here sets its StoreTransferRecord, and setting StoreTransferRecord
            ' adds the line here.
            Return GetCollection(Of TransferredProducts)("ProductsTransferred")
        End Get
    End Property
End Class
