' Copies XPO persistent objects, with the objects they reference, into the session given to the
' constructor. Clone makes a new object of the same class, records the source-to-copy pair, then
' copies plain properties, then collections. Reference values and collection items go through
' CloneValue. CloneValue returns an already made copy, or in synchronize mode looks for a matching
' object in the target session, and otherwise calls Clone again. The shared clonedObjects map is
' what ends this recursion on circular references.
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports System.Collections.Generic
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.Metadata.Helpers


''' <summary>
''' One instance keeps its source-to-copy map for its whole life, so all clones made through it
''' share copies of common referenced objects.
''' </summary>
Public Class CloneHelper
    Implements IDisposable
    ''' <summary>
    ''' Maps each source object already cloned to its copy in the target session. It is checked
    ''' before any lookup or new clone, so an object reached twice is copied once.
    ''' </summary>
    Private ReadOnly clonedObjects As Dictionary(Of Object, Object) = New Dictionary(Of Object, Object)()

    ''' <summary>
    ''' Every new object is created and searched for in this session. Dispose disposes it, so the
    ''' helper owns it from construction.
    ''' </summary>
    Private ReadOnly targetSession As Session

    Public Sub New(ByVal targetSession As Session)
        Me.targetSession = targetSession
    End Sub

    ''' <summary>
    ''' Same as the object overload with synchronize off: every reference not already in the map is
    ''' cloned rather than looked up.
    ''' </summary>
    Public Function Clone(Of T)(ByVal source As T) As T
        Return Clone(Of T)(source, False)
    End Function

    ''' <summary>
    ''' Casts the object result back to T. A null source gives Nothing, which CType turns into T's
    ''' default.
    ''' </summary>
    Public Function Clone(Of T)(ByVal source As T, ByVal synchronize As Boolean) As T
        Return CType(Clone(CObj(source), synchronize), T)
    End Function

    Public Function Clone(ByVal source As Object) As Object
        Return Clone(source, False)
    End Function

    ''' <summary>
    ''' Copies one object and returns the new, uncommitted object in the target session. When
    ''' synchronize is True, referenced objects may be reused from the target session instead of
    ''' copied.
    ''' </summary>
    Public Function Clone(ByVal source As Object, ByVal synchronize As Boolean) As Object
        If source Is Nothing Then Return Nothing
        ' Class metadata comes from the target session's dictionary, so members are enumerated as
        ' the target side defines them.
        Dim cci As XPClassInfo = Me.targetSession.GetClassInfo(source.GetType())
        Dim target As Object = cci.CreateNewObject(Me.targetSession)
        ' The pair is registered before any member is copied. A reference chain leading back to
        ' source then resolves to target instead of recursing forever. Calling Clone again on a
        ' source this instance already cloned throws ArgumentException, because Dictionary.Add
        ' rejects duplicate keys.
        Me.clonedObjects.Add(source, target)
        Dim memberInfo As XPMemberInfo
        ' Persistent properties are copied before collections, so references are set on the copy
        ' before its collections are filled.
        For Each memberInfo In cci.PersistentProperties
            CloneProperty(memberInfo, source, target, synchronize)
            Console.WriteLine("CloneProperty(" + memberInfo.Name + ",source,target,synchronize)")
        Next

        For Each memberInfo In cci.CollectionProperties
            CloneCollection(memberInfo, source, target, synchronize)
            Console.WriteLine("CloneCollection(" + memberInfo.Name + ",source,target,synchronize)")
        Next

        Return target
    End Function

    Private Sub CloneProperty(ByVal memberInfo As XPMemberInfo, ByVal source As Object, ByVal target As Object, ByVal synchronize As Boolean)
        ' Service fields and the key are left as the new object initialised them, so the copy gets
        ' its own identity rather than the source's key.
        If TypeOf memberInfo Is ServiceField OrElse memberInfo.IsKey Then Return
        Dim clonedValue As Object = Nothing
        ' A reference member holding Nothing leaves clonedValue as Nothing, and the copy's
        ' reference is cleared.
        If memberInfo.ReferenceType IsNot Nothing Then
            Dim value As Object = memberInfo.GetValue(source)
            If value IsNot Nothing Then
                clonedValue = CloneValue(value, synchronize, False)
            End If
        Else
            ' Non-reference values are assigned as they are: strings, numbers and similar values
            ' are shared, not deep-copied.
            clonedValue = memberInfo.GetValue(source)
        End If

        memberInfo.SetValue(target, clonedValue)
    End Sub

    Private Sub CloneCollection(ByVal memberInfo As XPMemberInfo, ByVal source As Object, ByVal target As Object, ByVal synchronize As Boolean)
        ' Only association collections that are many-to-many or aggregated are filled. Any other
        ' collection is left empty on the copy.
        If memberInfo.IsAssociation AndAlso (memberInfo.IsManyToMany OrElse memberInfo.IsAggregated) Then
            Dim targetCollection = CType(memberInfo.GetValue(target), XPBaseCollection)
            Dim sourceCollection = CType(memberInfo.GetValue(source), XPBaseCollection)
            For Each obj As IXPSimpleObject In sourceCollection
                ' cloneAlways is True for aggregated, non-many-to-many collections, so those items
                ' are always copied and never matched. Many-to-many items may be matched to
                ' existing target objects when synchronize is on.
                targetCollection.BaseAdd(CloneValue(obj, synchronize, Not memberInfo.IsManyToMany))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the target-session counterpart of propertyValue: a cached copy, a matched existing
    ''' object, or a fresh recursive clone, checked in that order.
    ''' </summary>
    Private Function CloneValue(ByVal propertyValue As Object, ByVal synchronize As Boolean, ByVal cloneAlways As Boolean) As Object
        ' The cache wins over everything else, including synchronize matching, so an object
        ' already copied in this run is never looked up.
        If clonedObjects.ContainsKey(propertyValue) Then
            Return clonedObjects(propertyValue)
        End If

        Dim clonedValue As Object = Nothing
        ' With synchronize off, or for aggregated collection items, clonedValue stays Nothing and
        ' the code falls through to a full clone below.
        If synchronize AndAlso Not cloneAlways Then
            ' Chooses a match field by the class's full name. Member access such as
            ' propertyValue.ProdID is late-bound and resolved at run time, so a class lacking that
            ' property raises an error here rather than at compile time.
            Select Case Me.targetSession.GetClassInfo(propertyValue).FullName
                Case "JalvoTia.Module.Products"
                    ' Example: a Products source with ProdID 42 matches the first target Products
                    ' whose ProdID equals 42. If none exists, FindObject returns Nothing and the
                    ' product is cloned below.
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("ProdID=?", propertyValue.ProdID)))
                Case "JalvoTia.Module.Warehouse"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("StoreHouseName=?", propertyValue.StoreHouseName)))
                Case "JalvoTia.Module.AccountLedger"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("AccountName=?", propertyValue.AccountName)))
                Case "JalvoTia.Module.AccountLedgerType"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("LedgerTypeName=?", propertyValue.LedgerTypeName)))
                Case "JalvoTia.Module.Employee"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("UserName=?", propertyValue.UserName)))
                Case "JalvoTia.Module.MeasurementUnit"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("MeasurementUnitName=?", propertyValue.MeasurementUnitName)))
                Case "JalvoTia.Module.Brand"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("BrandName=?", propertyValue.BrandName)))
                Case "JalvoTia.Module.ModeOfPayment"
                    ' Classes matched on Oid reuse an object only if the target session already
                    ' holds one with the same key value as the source.
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ProductReturnLines"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.DailyLedgerState"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.CashHandOver"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.EmployeeRole"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Name=?", propertyValue.Name)))
                Case "JalvoTia.Module.AdvanceBooking"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ModeOfPaymentinvoice"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.Counter"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("CounterName=?", propertyValue.CounterName)))
                Case "JalvoTia.Module.DailyRecord"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.SellRateCollection"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.SubDepartment"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("SubDepartmentName=?", propertyValue.SubDepartmentName)))
                Case "JalvoTia.Module.Department"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("DepartmentName=?", propertyValue.DepartmentName)))

                Case "JalvoTia.Module.StockAdjustment"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.AdvanceBookingLines"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.AccountLedgerTransfer"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ProductionProductOut"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ProductionProductIn"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.Production"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.TransportList"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("TransportName=?", propertyValue.TransportName)))
                Case "JalvoTia.Module.ReturntoDealer"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ReturnToDealerLines"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.ReferralWithdraw"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.Referral"
                    ' Referral, Customer and Dealer all match on MobileNumber, but each search
                    ' runs against its own class info, so a Customer never matches a Dealer with
                    ' the same number.
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("MobileNumber=?", propertyValue.MobileNumber)))
                Case "JalvoTia.Module.ReportArchive"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.BalanceWithdrawal"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.TransferredProducts"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.WarehouseProducts"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.StoreTransfer"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.SecurityMoney"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.CustomerGroup"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("GroupName=?", propertyValue.GroupName)))
                Case "JalvoTia.Module.Concession"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case "JalvoTia.Module.Customer"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("MobileNumber=?", propertyValue.MobileNumber)))
                Case "JalvoTia.Module.Dealer"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("MobileNumber=?", propertyValue.MobileNumber)))
                Case "JalvoTia.Module.WastageRecord"
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
                Case Else
                    ' Any class not listed is matched on Oid, which needs the object to expose an
                    ' Oid property at run time.
                    clonedValue = (Me.targetSession.FindObject(Me.targetSession.GetClassInfo(propertyValue), CriteriaOperator.Parse("Oid=?", propertyValue.Oid)))
            End Select
        End If

        ' A matched object is returned without being added to clonedObjects. Later references to
        ' the same source repeat the FindObject query. A clone, by contrast, is registered inside
        ' Clone.
        If clonedValue Is Nothing Then
            ' The recursive call passes synchronize on, so the new copy's own references are
            ' matched or cloned by the same rules.
            clonedValue = (Clone(propertyValue, synchronize))
        End If

        Return clonedValue
    End Function

    ''' <summary>
    ''' Disposing the helper also disposes the session passed to the constructor. Callers must not
    ''' use that session afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.targetSession IsNot Nothing Then
            Me.targetSession.Dispose()
        End If
    End Sub
End Class
