' Prints an advance booking each time the view's object space commits, using a print routine that
' each subclass supplies through PrintBooking. The controller subscribes to the Committed event
' when it activates and unsubscribes when it deactivates, so printing happens only while it is
' attached to an AdvanceBooking view.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.BaseImpl

Public MustInherit Class AdvanceBookingToTransaction
    Inherits ObjectViewController(Of ObjectView, AdvanceBooking)

    Private components As System.ComponentModel.IContainer

    Protected MustOverride Sub PrintBooking(oAdvBooking As AdvanceBooking)

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so InitializeComponent runs before the
        ' controller is added to the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        'Access and customize the target View control.
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Removes the handler added in OnActivated; without this, each reactivation would add
        ' another subscription and the booking would print more than once per commit.
        RemoveHandler ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub

    Private Sub OnObjectSpaceCommitted(sender As Object, e As EventArgs)
        Dim oAdvBookingos As IObjectSpace = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        Dim CreatedAdvanceBooking As AdvanceBooking = DirectCast(View.CurrentObject, AdvanceBooking)
        ' The view may have no current object, for example an empty list, so printing is skipped
        ' in that case.
        If CreatedAdvanceBooking IsNot Nothing Then
            PrintBooking(CreatedAdvanceBooking)
        End If
    End Sub
End Class
