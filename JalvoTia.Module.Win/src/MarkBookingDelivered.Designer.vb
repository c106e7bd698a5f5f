Partial Class MarkBookingDelivered
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    '''  Required method for Designer support - do not modify
    '''  the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MarkBookingDelivery = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'MarkBookingDelivery
        '
        Me.MarkBookingDelivery.Caption = "Booking Delivered"
        Me.MarkBookingDelivery.ConfirmationMessage = Nothing
        Me.MarkBookingDelivery.Id = "BookingDelivered"
        Me.MarkBookingDelivery.ImageName = "BO_Note"
        Me.MarkBookingDelivery.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.MarkBookingDelivery.TargetViewId = "AdvanceBooking_ListView"
        Me.MarkBookingDelivery.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.MarkBookingDelivery.ToolTip = Nothing
        Me.MarkBookingDelivery.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'MarkBookingDelivered
        '
        Me.Actions.Add(Me.MarkBookingDelivery)

    End Sub

    Friend WithEvents MarkBookingDelivery As DevExpress.ExpressApp.Actions.SimpleAction
End Class
