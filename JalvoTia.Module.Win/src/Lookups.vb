' Adds two list-view behaviours. FindLookupController works on Products list views and hooks the
' frame's FilterController, but only when program settings allow it and the signed-in employee has
' not disabled it. A 13-character search that begins with "99" becomes a BarCodeID match and is
' copied to the clipboard. After any full-text search that leaves exactly one row, that row is
' processed as if it had been opened. LedgerChangeFont restyles a grid list editor with bold fonts
' and a highlighted focused cell, and it turns sorting off.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public Class FindLookupController
    Inherits ObjectViewController(Of DevExpress.ExpressApp.ListView, Products)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub
    Private Sub SetFilterAction_ExecuteCompleted(ByVal sender As Object, ByVal e As ActionBaseEventArgs)
        ' This runs after the full-text filter action completes; zero or several matches leave the
        ' list as it is.
        If View.CollectionSource.GetCount = 1 Then
            Dim showDetailViewController As ListViewProcessCurrentObjectController = Frame.GetController(Of ListViewProcessCurrentObjectController)()
            If showDetailViewController IsNot Nothing Then
                ' Triggers the list's own process-current-object action, so a single match is
                ' handled without a further click.
                showDetailViewController.ProcessCurrentObjectAction.DoExecute()
            End If
        End If
    End Sub


    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.

        Dim SellRecordAutomationInInvoice = True
        ' Nothing as criteria takes the first ProgramSettings found; when none exists, automation
        ' stays on.
        Dim objprogramsetting As ProgramSettings = ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        If objprogramsetting Is Nothing Then
            SellRecordAutomationInInvoice = True
        Else
            SellRecordAutomationInInvoice = objprogramsetting.SellRecordAutomationInInvoice
        End If

        Dim filter As FilterController = Frame.GetController(Of FilterController)()
        Dim currentEmployee = Me.ObjectSpace.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
        If filter IsNot Nothing Then
            ' Both the setting and the employee flag must allow it; otherwise neither handler is
            ' attached and searches use standard criteria.
            If SellRecordAutomationInInvoice = True AndAlso currentEmployee.DisableFilterAutomation = False Then
                AddHandler filter.CustomBuildCriteria, AddressOf FilterController_CustomBuildCriteria
                AddHandler filter.FullTextFilterAction.ExecuteCompleted, AddressOf SetFilterAction_ExecuteCompleted
            End If
        End If
    End Sub

    Private Sub FilterController_CustomBuildCriteria(sender As Object, e As CustomBuildCriteriaEventArgs)
        If e.SearchText IsNot Nothing Then
            ' For example, "9912345678901" has length 13 and the prefix, so the criteria becomes
            ' BarCodeID = "1234", the four characters after the prefix, and the clipboard gets
            ' "Scale,9912345678901".
            If e.SearchText.StartsWith("99") AndAlso e.SearchText.Length = 13 Then
                e.Criteria = DevExpress.Data.Filtering.CriteriaOperator.Parse("BarCodeID=?", e.SearchText.Substring(2, 4))
                Clipboard.SetText("Scale," & e.SearchText)
                e.Handled = True
            Else
                ' Leaving Handled false lets FilterController build its default criteria; a
                ' Nothing search text leaves the arguments untouched.
                e.Handled = False
            End If
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        Dim filter As FilterController = Frame.GetController(Of FilterController)()
        If filter IsNot Nothing Then
            ' Removing a handler that was never added does nothing, so this runs whether or not
            ' OnViewControlsCreated attached them.
            RemoveHandler filter.CustomBuildCriteria, AddressOf FilterController_CustomBuildCriteria
            RemoveHandler filter.FullTextFilterAction.ExecuteCompleted, AddressOf SetFilterAction_ExecuteCompleted
        End If
    End Sub
End Class
Partial Public Class LedgerChangeFont
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
        Dim listEditor As DevExpress.ExpressApp.Win.Editors.GridListEditor = TryCast(CType(View, DevExpress.ExpressApp.ListView).Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)
        If listEditor IsNot Nothing Then
            Dim gridView As DevExpress.ExpressApp.Win.Editors.XafGridView = listEditor.GridView
            gridView.OptionsCustomization.AllowSort = False
            gridView.Appearance.FocusedCell.BackColor = Color.LightGoldenrodYellow
            Dim myFont As Font = New Font("Calibri", 14, FontStyle.Bold)
            gridView.Appearance.Row.Font = myFont
            gridView.Appearance.FooterPanel.Font = myFont
            gridView.Appearance.HeaderPanel.Font = myFont
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
End Class
