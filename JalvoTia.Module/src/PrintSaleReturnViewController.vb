' Base controller for ProductReturn detail views that prints the return whenever the view's object
' space is committed. The Committed handler is added in OnActivated and removed in OnDeactivated.
' While the view is active, every successful save passes the current return to the subclass's
' PrintReport, unless there is no current object.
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

Public MustInherit Class PrintSaleReturnViewController
    Inherits ObjectViewController(Of DetailView, ProductReturn)

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Runs the parameterless constructor for its setup, then adds itself to the given container.
    ''' </summary>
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
        TargetObjectType = GetType(ProductReturn)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        AddHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub
    Private Sub OnObjectSpaceCommitted(sender As Object, [e] As EventArgs)
        Dim os2 = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))

        ' The current object is read at commit time, so the print reflects the values just saved.
        Dim sellreturn = CType(Me.View.CurrentObject, ProductReturn)
        If sellreturn IsNot Nothing Then
            PrintReport(sellreturn)
        End If

    End Sub

    ''' <summary>
    ''' Subclasses decide how the return is printed.
    ''' </summary>
    Protected MustOverride Sub PrintReport(oproductreturn As ProductReturn)

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' Without this removal, a reactivated view would hold two handlers and print each save
        ' twice.
        RemoveHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub
End Class
