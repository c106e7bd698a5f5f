Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base

Partial Public Class ChangeInvoiceStatus
    Inherits ViewController
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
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

    ''' <summary>
    ''' Runs once per chosen item. Every selected invoice gets that item's Data ("0" Pending, "1"
    ''' Processing, "2" Completed, "3" Refunded) as its status, and one commit then saves them all
    ''' together.
    ''' </summary>
    Private Sub SingleChoiceAction1_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles SingleChoiceAction1.Execute
        For Each obj As SellInvoice In e.SelectedObjects
            obj.Status = e.SelectedChoiceActionItem.Data
        Next
        ObjectSpace.CommitChanges()
        Application.ShowViewStrategy.ShowMessage("Operation completed.", InformationType.Success, 3000, InformationPosition.Top)
    End Sub
End Class
