' Adds a Receive PO action to PurchaseMemo list views that accepts a purchase memo only when its
' cost stays below its sell value. When the action runs, each buy record is priced at its
' product's SellRate times its quantity, and the memo Total plus all expense amounts must be
' strictly lower than that sum. An accepted memo is marked Received and committed first. After
' that, each product's last purchase rate and supplier are updated from its buy record. A rejected
' memo only produces a message box.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports JalvoTia.Module.XafSolution.Module.BusinessObjects
Imports DevExpress.Xpo

Public Class PurchaseMemoReceive
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ReceivePO = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'PurchaseMemoReceive
        '
        Me.ReceivePO.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ReceivePO.Caption = "Receive PO"
        Me.ReceivePO.ConfirmationMessage = "Are you sure to receive the selected purchase order?"
        Me.ReceivePO.Id = "ReceivePO"
        Me.ReceivePO.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.ReceivePO.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ReceivePO.ToolTip = Nothing
        Me.ReceivePO.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        Me.Actions.Add(Me.ReceivePO)
        Me.TargetObjectType = GetType(PurchaseMemo)

    End Sub

    Friend WithEvents ReceivePO As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub ReceivePO_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ReceivePO.Execute
        ' The action requires exactly one selected object, so index 0 is the memo being received.
        Dim PR = CType(e.SelectedObjects(0), PurchaseMemo)
        Dim totalSellPrice As Decimal = 0
        For Each br In PR.BuyRecords
            totalSellPrice = totalSellPrice + (br.Products.SellRate * br.Quantity)
        Next
        ' Example: a Total of 900 plus expenses of 50 gives 950, against two records of 5 units at
        ' SellRate 100 giving 1000, so the memo is received; a cost equal to the sell value is
        ' rejected.
        If PR.Total + PR.Expenses.Sum(Function(pc) pc.Amount) < totalSellPrice Then
            PR.PurchaseMemoStatus = PurchaseMemo.MemoStatus.Received
            PR.Save()
            Me.ObjectSpace.CommitChanges()
            Me.View.Refresh()
            ' Each product is saved and committed on its own, so a failure partway leaves earlier
            ' products updated and the memo already Received.
            For Each br In PR.BuyRecords
                br.Products.LPR = br.EffectiveRate
                br.Products.LastPurchasedFrom = br.PurchaseMemo.Dealer.DealerWithMobile
                br.Products.Save()
                Me.ObjectSpace.CommitChanges()
            Next
        Else
            MsgBox("You purchase price is higher than your sell price for this purchase memo.")
        End If
    End Sub
End Class
