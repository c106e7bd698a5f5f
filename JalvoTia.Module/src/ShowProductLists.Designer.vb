<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowProductLists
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
        Me.ShowProductList = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'ShowProductList
        '
        Me.ShowProductList.AcceptButtonCaption = "Add To Record"
        Me.ShowProductList.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ShowProductList.CancelButtonCaption = Nothing
        Me.ShowProductList.Caption = "Product List"
        Me.ShowProductList.ConfirmationMessage = Nothing
        Me.ShowProductList.Id = "OpenProductList"
        Me.ShowProductList.ImageName = "BO_Product_Group"
        Me.ShowProductList.PaintStyle = DevExpress.ExpressApp.Templates.ActionItemPaintStyle.CaptionAndImage
        Me.ShowProductList.TargetViewId = "SellInvoice_SellRecords_ListView;PurchaseMemo_BuyRecords_ListView;AdvanceBooking_Ad" & _
            "vanceBookingLines_ListView;ProductReturn_ProductReturnLines_ListView;ReturntoDea" & _
            "ler_ReturnToDealerLines_ListView"
        Me.ShowProductList.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ShowProductList.ToolTip = Nothing
        Me.ShowProductList.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ShowProductLists
        '
        Me.Actions.Add(Me.ShowProductList)

    End Sub

    Friend WithEvents ShowProductList As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class
