Partial Class PrintBarcode
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PrintBarcodeByProducts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.BarcodePrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'PrintBarcodeByProducts
        '
        Me.PrintBarcodeByProducts.Caption = "Print Barcode By Products"
        Me.PrintBarcodeByProducts.ConfirmationMessage = Nothing
        Me.PrintBarcodeByProducts.Id = "PrintBarcodeByProducts"
        Me.PrintBarcodeByProducts.ImageName = "Action_Printing_Print"
        Me.PrintBarcodeByProducts.TargetViewId = "Products_ListView"
        Me.PrintBarcodeByProducts.ToolTip = Nothing
        '
        'BarcodePrint
        '
        Me.BarcodePrint.Caption = "Print Barcode"
        Me.BarcodePrint.ConfirmationMessage = Nothing
        Me.BarcodePrint.Id = "PrintBarcode"
        Me.BarcodePrint.ImageName = "Action_Printing_Print"
        Me.BarcodePrint.TargetObjectType = GetType(PurchaseMemo)
        Me.BarcodePrint.TargetViewId = "PurchaseMemo_ListView"
        Me.BarcodePrint.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.BarcodePrint.ToolTip = Nothing
        Me.BarcodePrint.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'PrintBarcode
        '
        Me.Actions.Add(Me.BarcodePrint)
        Me.Actions.Add(Me.PrintBarcodeByProducts)

    End Sub

    Friend WithEvents BarcodePrint As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents PrintBarcodeByProducts As DevExpress.ExpressApp.Actions.SimpleAction
End Class
