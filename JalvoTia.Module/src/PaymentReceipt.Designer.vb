Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI

Partial Public Class PaymentReceipt
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.CollectionDataSource1 = New CollectionDataSource()
        Me.label1 = New XRLabel()
        Me.ReportHeader = New ReportHeaderBand()
        Me.label2 = New XRLabel()
        Me.label3 = New XRLabel()
        Me.label4 = New XRLabel()
        Me.label5 = New XRLabel()
        Me.Detail = New DetailBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.Transaction"
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(650!, 25!)
        Me.label1.Text = "Payment Receipt"
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.label1})
        Me.ReportHeader.HeightF = 30!
        Me.ReportHeader.Name = "ReportHeader"
        Me.label2.LocationFloat = New PointFloat(0!, 0!)
        Me.label2.Name = "label2"
        Me.label2.SizeF = New SizeF(650!, 20!)
        Me.label2.Text = "[TransactionID]   [Customer.BuyerName][Dealer.DealerName]"
        Me.label3.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[TransactionDate]")})
        Me.label3.LocationFloat = New PointFloat(0!, 20!)
        Me.label3.Name = "label3"
        Me.label3.SizeF = New SizeF(650!, 20!)
        Me.label3.TextFormatString = "{0:dd/MM/yyyy}"
        Me.label4.LocationFloat = New PointFloat(0!, 40!)
        Me.label4.Name = "label4"
        Me.label4.SizeF = New SizeF(650!, 20!)
        Me.label4.Text = "[TransactionSummary]"
        Me.label5.LocationFloat = New PointFloat(0!, 60!)
        Me.label5.Name = "label5"
        Me.label5.SizeF = New SizeF(650!, 20!)
        Me.label5.Text = "Received: [Deposit]   Paid: [Due]"
        Me.Detail.Controls.AddRange(New XRControl() {Me.label2, Me.label3, Me.label4, Me.label5})
        Me.Detail.HeightF = 85!
        Me.Detail.Name = "Detail"
        Me.Bands.AddRange(New Band() {Me.ReportHeader, Me.Detail})
        Me.ComponentStorage.AddRange(New IComponent() {Me.CollectionDataSource1})
        Me.DataSource = Me.CollectionDataSource1
        CType(Me.CollectionDataSource1, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

    Friend WithEvents CollectionDataSource1 As CollectionDataSource
    Friend WithEvents label1 As XRLabel
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents label2 As XRLabel
    Friend WithEvents label3 As XRLabel
    Friend WithEvents label4 As XRLabel
    Friend WithEvents label5 As XRLabel
    Friend WithEvents Detail As DetailBand
End Class
