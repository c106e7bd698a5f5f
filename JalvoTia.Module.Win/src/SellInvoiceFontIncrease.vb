' Enlarges the deposit, discount, total cash paid and change fields of the sell invoice detail
' view to 18-point Verdana, and makes entering any of them select all of its text. Once the window
' first appears, it moves focus into the new-item row of the nested SellRecords grid and opens its
' cell editor. OnActivated hooks the form's Shown event, and OnViewControlsCreated styles the four
' editors and attaches one shared Enter handler to each. OnDeactivated detaches both, so these
' methods must stay in step.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports System.Drawing
Imports System.Windows.Forms

Public Class SellInvoiceFontIncrease
    Inherits ViewController

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so the view targeting is set, then adds itself
        ' to the container, which disposes it along with the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TargetViewId = "SellInvoice_DetailView"
        TargetViewType = ViewType.DetailView
        TypeOfView = GetType(DetailView)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Perform various tasks depending on the target View.
        AddHandler TryCast(Frame.Template, Form).Shown, AddressOf ViewController1_Shown
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.

        Dim depositPropertyEditor As PropertyEditor = CType(CType(View, DetailView).FindItem("Deposit"), PropertyEditor)
        ' FindItem finds the item by property name, and its Control is cast to TextEdit; a Nothing
        ' control passes through CType and is skipped by the check below.
        Dim depositTextEdit As DevExpress.XtraEditors.TextEdit = CType(depositPropertyEditor.Control, DevExpress.XtraEditors.TextEdit)
        If depositTextEdit IsNot Nothing Then
            ' A Font built from a family name and a size uses points, so each of the four editors
            ' gets 18 pt text.
            depositTextEdit.Font = New Font("Verdana", 18)
            If depositTextEdit.MaskBox IsNot Nothing Then
                ' The handler goes on the inner MaskBox, the actual text box. The same handler
                ' serves all four editors because it works only from sender.
                AddHandler depositTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If

        End If

        Dim discountPropertyEditor As PropertyEditor = CType(CType(View, DetailView).FindItem("Discount"), PropertyEditor)
        Dim discountTextEdit As DevExpress.XtraEditors.TextEdit = CType(discountPropertyEditor.Control, DevExpress.XtraEditors.TextEdit)
        If discountTextEdit IsNot Nothing Then
            discountTextEdit.Font = New Font("Verdana", 18)
            If discountTextEdit.MaskBox IsNot Nothing Then
                AddHandler discountTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If

        End If
        Dim totalCashPaidPropertyEditor As PropertyEditor = CType(CType(View, DetailView).FindItem("TotalCashPaid"), PropertyEditor)
        Dim totalCashPaidTextEdit As DevExpress.XtraEditors.TextEdit = CType(totalCashPaidPropertyEditor.Control, DevExpress.XtraEditors.TextEdit)
        If totalCashPaidTextEdit IsNot Nothing Then
            totalCashPaidTextEdit.Font = New Font("Verdana", 18)
            If totalCashPaidTextEdit.MaskBox IsNot Nothing Then
                AddHandler totalCashPaidTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If

        End If
        Dim ChangeCalculatedPropertyEditor As PropertyEditor = CType(CType(View, DetailView).FindItem("ChangeCalculated"), PropertyEditor)
        Dim ChangeCalculatedTextEdit As DevExpress.XtraEditors.TextEdit = CType(ChangeCalculatedPropertyEditor.Control, DevExpress.XtraEditors.TextEdit)
        If ChangeCalculatedTextEdit IsNot Nothing Then
            ChangeCalculatedTextEdit.Font = New Font("Verdana", 18)
            If ChangeCalculatedTextEdit.MaskBox IsNot Nothing Then
                AddHandler ChangeCalculatedTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If

        End If
    End Sub

    Public Sub discountmaskbox_enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim discountMaskBox As DevExpress.XtraEditors.TextBoxMaskBox = CType(sender, DevExpress.XtraEditors.TextBoxMaskBox)
        ' BeginInvoke queues the selection on the message loop, so it runs after the Enter event
        ' has returned rather than inside it.
        discountMaskBox.BeginInvoke(CType(Sub()
                                              'selectinput on textbox enter
                                              discountMaskBox.MaskBoxSelectionStart = 0
                                              ' Selecting from 0 for TextLength characters covers
                                              ' the whole text. With "125.50" the selection is 6
                                              ' characters, so typing replaces the old value.
                                              discountMaskBox.MaskBoxSelectionLength = discountMaskBox.TextLength
                                          End Sub, MethodInvoker))

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Removing with AddressOf the same method matches the delegate added in OnActivated.
        RemoveHandler TryCast(Frame.Template, Form).Shown, AddressOf ViewController1_Shown

        Dim discountPropertyEditor As PropertyEditor = CType(CType(View, DetailView).FindItem("Discount"), PropertyEditor)
        Dim discountTextEdit As DevExpress.XtraEditors.TextEdit = CType(discountPropertyEditor.Control, DevExpress.XtraEditors.TextEdit)
        If discountTextEdit IsNot Nothing Then
            If discountTextEdit.MaskBox IsNot Nothing Then
                RemoveHandler discountTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If
        End If
        ' Covers the three other fields wired in OnViewControlsCreated; removing a handler that
        ' was never added does nothing.
        For Each otherName As String In {"Deposit", "TotalCashPaid", "ChangeCalculated"}
            Dim otherTextEdit As DevExpress.XtraEditors.TextEdit = CType(CType(CType(View, DetailView).FindItem(otherName), PropertyEditor).Control, DevExpress.XtraEditors.TextEdit)
            If otherTextEdit IsNot Nothing AndAlso otherTextEdit.MaskBox IsNot Nothing Then
                RemoveHandler otherTextEdit.MaskBox.Enter, AddressOf discountmaskbox_enter
            End If
        Next
        ' Unsubscribe from previously subscribed events and release other references and resources.
    End Sub

    Private Sub ViewController1_Shown(ByVal sender As Object, ByVal e As EventArgs)
        ' Reaches the nested SellRecords list through its ListPropertyEditor, and the casts
        ' require its editor to be a GridListEditor.
        Dim listPropertyEditorText As ListPropertyEditor = CType(CType(View, DetailView).FindItem("SellRecords"), ListPropertyEditor)
        Dim listView1 As DevExpress.ExpressApp.ListView = listPropertyEditorText.ListView
        Dim gridListEditor1 As GridListEditor = CType(listView1.Editor, GridListEditor)
        Dim gridView As XafGridView = gridListEditor1.GridView
        ' Focusing the new-item row and opening its editor lets the user start typing a new sell
        ' record as soon as the form appears.
        gridView.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle
        gridView.ClearSelection()
        gridView.ShowEditor()
    End Sub
End Class
