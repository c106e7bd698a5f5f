' Restyles the grid of a list view: sorting turned off, striped rows, a highlighted focused cell,
' bold Verdana fonts and a wide row indicator that shows row numbers. The grid view is kept in a
' field when the view's controls are created. That lets the draw handler added at that point be
' removed again on deactivation.
Imports DevExpress.Data
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Drawing

Public Class PurchaseGridFormat
    ''' <summary>
    ''' Set only when the list editor is a grid editor, and Nothing otherwise; the deactivation
    ''' check relies on that.
    ''' </summary>
    Dim gview As XafGridView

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

        Dim gridlisteditor As GridListEditor = TryCast(CType(View, ListView).Editor, GridListEditor)
        If Not gridlisteditor Is Nothing Then
            gview = gridlisteditor.GridView

            gview.OptionsCustomization.AllowSort = False
            gview.OptionsView.EnableAppearanceOddRow = True
            gview.Appearance.OddRow.BackColor = Color.FromArgb(244, 244, 244)
            ' Widened so the row numbers drawn by the indicator handler fit.
            gview.IndicatorWidth = 75
            gview.Appearance.FocusedCell.BackColor = Color.LightGoldenrodYellow
            Dim myFont As Font = New Font("Verdana", 12, FontStyle.Bold)
            gview.Appearance.Row.Font = myFont
            gview.Appearance.FooterPanel.Font = myFont
            gview.Appearance.HeaderPanel.Font = myFont

            AddHandler gview.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf GView_CustomRowIndicator)
        End If
    End Sub
    Private Sub GView_CustomRowIndicator(ByVal sender As Object, ByVal e As RowIndicatorCustomDrawEventArgs)
        ' Negative handles, which are not data rows, keep their default indicator; handle 0 is
        ' shown as 1 and handle 9 as 10.
        If e.RowHandle >= 0 Then
            e.Info.DisplayText = CType(e.RowHandle.ToString, Double) + 1
        End If
    End Sub
    Private Sub GView_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs)
        Dim gview As XafGridView = TryCast(sender, XafGridView)
        If e.Column.FieldName = "SN" AndAlso e.IsGetData Then e.Value = e.ListSourceRowIndex + 1
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()

        If gview IsNot Nothing Then
            RemoveHandler gview.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf GView_CustomRowIndicator)
        End If
    End Sub
End Class
