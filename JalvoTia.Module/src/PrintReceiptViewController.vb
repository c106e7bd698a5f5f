' Base controller for Transaction detail views. After each commit of the view's object space, it
' archives and prints a receipt for customer-payment transactions. The archive entry is written
' through its own object space, which is committed and disposed before the subclass's PrintReceipt
' is called. Other transaction types are not archived or printed.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UI.PivotGrid
Imports DevExpress.ExpressApp.Model.DomainLogics
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.Data.Filtering

Public MustInherit Class PrintReceiptViewController
    Inherits ObjectViewController(Of DetailView, Transaction)

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        TargetObjectType = GetType(Transaction)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        AddHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        RemoveHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub

    Protected MustOverride Sub PrintReceipt(otransaction As Transaction)
    Private Sub OnObjectSpaceCommitted(sender As Object, [e] As EventArgs)
        Dim os2 = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))

        Dim otransaction = CType(Me.View.CurrentObject, Transaction)


        ' Only customer payments get a receipt; any other type returns without archiving or
        ' printing.
        If otransaction.TransactionType = Transaction.trtype.CustomerPayment Then
            If otransaction IsNot Nothing Then


                ' A separate object space keeps the archive entry out of the view's own changes.
                ' Its commit does not raise this view's Committed event again.
                Dim obs = Application.CreateObjectSpace()

                Dim ar = obs.CreateObject(Of ReportArchive)()
                ar.GenerationDate = Today
                ar.TransactionID = otransaction.TransactionID
                ' Only the expected path is recorded: a Receipts folder under the current working
                ' directory, named by the transaction ID plus .pdf. Nothing here writes the file.
                ar.FileLocation = Environment.CurrentDirectory + "\Receipts\" + otransaction.TransactionID + ".pdf"
                ' The customer is fetched again into obs because an object from the view's space
                ' cannot be referenced from another object space.
                ar.Customer = obs.GetObject(Of Customer)(otransaction.Customer)
                ar.Save()
                obs.CommitChanges()
                obs.Dispose()
                PrintReceipt(otransaction)
            End If
        End If
    End Sub


End Class
