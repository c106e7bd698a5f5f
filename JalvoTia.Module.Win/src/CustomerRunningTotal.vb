Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Handles the unbound RunningTotal column of Customer_Transactions_ListView, the view set as this
''' controller's target.
''' </summary>
Public Class CustomerRunningTotal
    Inherits DevExpress.ExpressApp.ViewController

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.

    End Sub
    Private Sub GridView1_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        ' Only get requests for RunningTotal are answered. Set requests and other columns are left
        ' untouched.
        If e.Column.FieldName = "RunningTotal" AndAlso e.IsGetData Then
            ' The first data-source row takes its own FinalStand, wherever sorting or filtering
            ' shows it. Every later row shows the literal text "Total".
            If e.ListSourceRowIndex = 0 Then
                e.Value = view.GetListSourceRowCellValue(e.ListSourceRowIndex, "FinalStand")
            Else
                e.Value = "Total"
            End If

        End If
    End Sub



    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
End Class
