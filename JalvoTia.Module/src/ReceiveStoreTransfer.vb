' Marks one selected store transfer as received and makes sure each transferred product has a
' warehouse product record in both the source and the destination warehouse. The action appears
' only on the StoreTransfer_Receive list view with exactly one transfer selected, and it asks for
' confirmation first. It then sets the completion flag and receipt time, finds or creates the
' warehouse records, commits the object space once and refreshes the view.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC


Public Class ReceiveStoreTransfer
    Inherits ViewController

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ReceiveTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'ReceiveTransfer
        '
        Me.ReceiveTransfer.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ReceiveTransfer.Caption = "Receive Transfer"
        Me.ReceiveTransfer.ConfirmationMessage = "Are you sure you want to recceive selected transfer?"
        Me.ReceiveTransfer.Id = "ReceiveTransfer"
        Me.ReceiveTransfer.ImageName = "BO_Quote"
        Me.ReceiveTransfer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.ReceiveTransfer.TargetObjectsCriteria = ""
        Me.ReceiveTransfer.TargetObjectType = GetType(StoreTransfer)
        Me.ReceiveTransfer.TargetViewId = "StoreTransfer_Receive"
        Me.ReceiveTransfer.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ReceiveTransfer.ToolTip = Nothing
        Me.ReceiveTransfer.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ReceiveStoreTransfer
        '
        Me.Actions.Add(Me.ReceiveTransfer)

    End Sub

    Friend WithEvents ReceiveTransfer As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub ReceiveTransfer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ReceiveTransfer.Execute
        Dim currentTransfer As StoreTransfer = CType(e.SelectedObjects(0), StoreTransfer)
        ' An already received transfer returns at once, so a second click changes nothing.
        If (currentTransfer.TransferComplete = True) Then
            Return
        End If
        currentTransfer.TransferComplete = True
        ' Formatting the current time and parsing it back with the same pattern drops fractions of
        ' a second, so 14:05:09.730 becomes 14:05:09.
        currentTransfer.ReceivedDate = DateTime.ParseExact(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture)
        currentTransfer.Save()
        For Each prod As TransferredProducts In currentTransfer.ProductsTransferred
            ' True also searches objects not yet committed, so two lines with the same ProductName
            ' reuse the record created for the first line instead of making a second one.
            Dim toProduct As WarehouseProducts = Me.ObjectSpace.FindObject(Of WarehouseProducts)(CriteriaOperator.And(New BinaryOperator("ProductName", prod.ProductName), New BinaryOperator("WareHouseName", currentTransfer.TransferTo)), True)
            If (toProduct IsNot Nothing) Then
            Else
                toProduct = Me.ObjectSpace.CreateObject(Of WarehouseProducts)()
                toProduct.ProductName = prod.ProductName
                toProduct.WareHouseName = currentTransfer.TransferTo
            End If
            ' Records are only located or created here, and this loop changes no quantity on them.
            toProduct.Save()
            Dim fromProduct As WarehouseProducts = Me.ObjectSpace.FindObject(Of WarehouseProducts)(CriteriaOperator.And(New BinaryOperator("ProductName", prod.ProductName), New BinaryOperator("WareHouseName", currentTransfer.TransferFrom)), True)
            If (fromProduct IsNot Nothing) Then
            Else
                fromProduct = Me.ObjectSpace.CreateObject(Of WarehouseProducts)()
                fromProduct.ProductName = prod.ProductName
                fromProduct.WareHouseName = currentTransfer.TransferFrom
            End If
            fromProduct.Save()
        Next
        ' A single commit persists the flag, the date and every new warehouse record together.
        Me.ObjectSpace.CommitChanges()

        Me.View.Refresh()
        Me.Application.ShowViewStrategy.ShowMessage("Store Transfer has been received.", InformationType.Success, 4000, InformationPosition.Bottom)
    End Sub
End Class
