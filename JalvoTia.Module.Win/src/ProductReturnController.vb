Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraEditors
Imports System.Drawing

Public Class ProductReturnController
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
        If View.Id = "ProductReturn_DetailView" Then
            increasefont("Customer")
            increasefont("Total")
            increasefont("Deposit")
            increasefont("MemoID")
            increasefont("Discount")
        End If

        If View.Id = "AdvanceBooking_DetailView" Then
            increasefont("Total")
            increasefont("Deposit")
            increasefont("Discount")
            increasefont("Customer")
            increasefont("Due")
        End If


    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub

    Public Sub increasefont(pe As String)
        ' An item missing from the view, or one whose control is not a BaseEdit, is skipped
        ' silently.
        On Error Resume Next
        Dim editor As PropertyEditor = CType(CType(View, DetailView).FindItem(pe), PropertyEditor)
        ' Each call makes a new 16-point Verdana font for the control.
        CType(editor.Control, BaseEdit).Font = New Font("Verdana", 16)
    End Sub
End Class
