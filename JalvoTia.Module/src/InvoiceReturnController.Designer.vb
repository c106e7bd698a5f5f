<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InvoiceReturnController
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ActCreateProductReturn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'ActCreateProductReturn
        '
        Me.ActCreateProductReturn.AcceptButtonCaption = Nothing
        Me.ActCreateProductReturn.CancelButtonCaption = Nothing
        Me.ActCreateProductReturn.Caption = "Return Product"
        Me.ActCreateProductReturn.ConfirmationMessage = Nothing
        Me.ActCreateProductReturn.Id = "CreateProductReturn"
        Me.ActCreateProductReturn.TargetObjectsCriteria = "Customer.MobileNumber<>'0000'"
        Me.ActCreateProductReturn.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.ActCreateProductReturn.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.ActCreateProductReturn.ToolTip = Nothing
        Me.ActCreateProductReturn.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'InvoiceReturnController
        '
        Me.Actions.Add(Me.ActCreateProductReturn)
        Me.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView

    End Sub

    Friend WithEvents ActCreateProductReturn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
