Partial Class AddProductsByTag
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.AddProductByTag = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'AddProductByTag
        '
        Me.AddProductByTag.AcceptButtonCaption = Nothing
        Me.AddProductByTag.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.AddProductByTag.CancelButtonCaption = Nothing
        Me.AddProductByTag.Caption = "Add Product By Tag"
        Me.AddProductByTag.ConfirmationMessage = Nothing
        Me.AddProductByTag.Id = "ProductByTag"
        Me.AddProductByTag.TargetViewId = "SellInvoice_SellRecords_ListView;PurchaseMemo_BuyRecords_ListView;AdvanceBooking_AdvanceBooking" & _
            "Lines_ListView;ProductReturn_ProductReturnLines_ListView;ReturntoDealer_ReturnToDealerLines_ListView"
        Me.AddProductByTag.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.AddProductByTag.ToolTip = Nothing
        Me.AddProductByTag.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'AddProductsByTag
        '
        Me.Actions.Add(Me.AddProductByTag)

    End Sub

    Friend WithEvents AddProductByTag As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
