''' <summary>
''' Adds a "Booking Delivered" action to the advance booking list, for one selected booking at a
''' time.
''' </summary>
Public Class MarkBookingDelivered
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
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub

    Private Sub MarkBookingDelivery_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles MarkBookingDelivery.Execute
        ' The action requires a single selected object, so index 0 always exists.
        Dim oadvance As AdvanceBooking = e.SelectedObjects(0)
        oadvance.BookingDelivered = True
        oadvance.Save()
        ' Commit first so the flag is stored before the list reloads.
        Me.ObjectSpace.CommitChanges()
        ' The refresh makes the list show the saved flag.
        Me.View.Refresh()

    End Sub
End Class
