Partial Class PurchaseMemoDiscount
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
        Me.PMApplyDiscount = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'PMApplyDiscount
        '
        Me.PMApplyDiscount.Caption = "Apply Discount"
        Me.PMApplyDiscount.ConfirmationMessage = Nothing
        Me.PMApplyDiscount.Id = "PMApplyDiscount"
        Me.PMApplyDiscount.ImageName = "BO_Sale_v92"
        Me.PMApplyDiscount.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.PMApplyDiscount.ToolTip = Nothing
        Me.PMApplyDiscount.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'PurchaseMemoDiscount
        '
        Me.Actions.Add(Me.PMApplyDiscount)
        Me.TargetObjectType = GetType(PurchaseMemo)

    End Sub

    Friend WithEvents PMApplyDiscount As DevExpress.ExpressApp.Actions.SimpleAction
End Class
