' Sets the ItemStatus of every selected Products record from a single-choice action. Choice data 0
' deactivates and 1 activates, each only after the user answers Yes to a message box. The changes
' are then committed and the view refreshed.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base

Public Class Properties
    Inherits ViewController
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

    ''' <summary>
    ''' Choice data is compared as a plain Object, so any value other than 0 or 1 leaves the
    ''' products untouched. A No answer also changes nothing.
    ''' </summary>
    Private Sub ChangeItemStatus_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles ChangeItemStatus.Execute
        Dim sel As Object = e.SelectedChoiceActionItem.Data
        If sel = 0 Then
            Dim msg = MsgBox("Do you really want to deactive the selected item(s) ", vbYesNo)
            If msg = vbYes Then

                For Each obj In e.SelectedObjects

                    Dim prod As Products = CType(obj, Products)
                    prod.ItemStatus = Products.ProdStatus.Inactive
                    prod.Save()
                Next
                ' The commit runs once after the loop, so all selected items are saved together.
                ' Refresh then redraws the view with the new statuses.
                View.ObjectSpace.CommitChanges()
                View.Refresh()
            End If


        ElseIf sel = 1 Then
            Dim msg = MsgBox("Do you really want to activate the selected item(s) ", vbYesNo)
            If msg = vbYes Then

                For Each obj In e.SelectedObjects

                    Dim prod As Products = CType(obj, Products)
                    prod.ItemStatus = Products.ProdStatus.Active
                    prod.Save()
                Next
                View.ObjectSpace.CommitChanges()
                View.Refresh()

            End If
        End If


    End Sub
End Class
