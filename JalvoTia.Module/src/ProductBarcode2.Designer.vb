Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI

Partial Public Class ProductBarcode2
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Dim code128Generator2 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.CollectionDataSource1 = New CollectionDataSource()
        Me.label1 = New XRLabel()
        Me.barCode1 = New XRBarCode()
        Me.label2 = New XRLabel()
        Me.label3 = New XRLabel()
        Me.barCode2 = New XRBarCode()
        Me.label4 = New XRLabel()
        Me.Detail = New DetailBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.ProductLabel"
        Me.label1.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[ProductName]")})
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(200!, 20!)
        Me.barCode1.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[BarCodeID]")})
        Me.barCode1.LocationFloat = New PointFloat(0!, 20!)
        Me.barCode1.Name = "barCode1"
        Me.barCode1.ShowText = False
        Me.barCode1.SizeF = New SizeF(200!, 40!)
        Me.barCode1.Symbology = code128Generator1
        Me.label2.LocationFloat = New PointFloat(0!, 60!)
        Me.label2.Name = "label2"
        Me.label2.SizeF = New SizeF(200!, 20!)
        Me.label2.Text = "[ProductID]  Price: [SellRate]"
        Me.label3.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[ProductName]")})
        Me.label3.LocationFloat = New PointFloat(210!, 0!)
        Me.label3.Name = "label3"
        Me.label3.SizeF = New SizeF(200!, 20!)
        Me.barCode2.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[BarCodeID]")})
        Me.barCode2.LocationFloat = New PointFloat(210!, 20!)
        Me.barCode2.Name = "barCode2"
        Me.barCode2.ShowText = False
        Me.barCode2.SizeF = New SizeF(200!, 40!)
        Me.barCode2.Symbology = code128Generator2
        Me.label4.LocationFloat = New PointFloat(210!, 60!)
        Me.label4.Name = "label4"
        Me.label4.SizeF = New SizeF(200!, 20!)
        Me.label4.Text = "[ProductID]  Price: [SellRate]"
        Me.Detail.Controls.AddRange(New XRControl() {Me.label1, Me.barCode1, Me.label2, Me.label3, Me.barCode2, Me.label4})
        Me.Detail.HeightF = 85!
        Me.Detail.Name = "Detail"
        Me.Bands.AddRange(New Band() {Me.Detail})
        Me.ComponentStorage.AddRange(New IComponent() {Me.CollectionDataSource1})
        Me.DataSource = Me.CollectionDataSource1
        CType(Me.CollectionDataSource1, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

    Friend WithEvents CollectionDataSource1 As CollectionDataSource
    Friend WithEvents label1 As XRLabel
    Friend WithEvents barCode1 As XRBarCode
    Friend WithEvents label2 As XRLabel
    Friend WithEvents label3 As XRLabel
    Friend WithEvents barCode2 As XRBarCode
    Friend WithEvents label4 As XRLabel
    Friend WithEvents Detail As DetailBand
End Class
