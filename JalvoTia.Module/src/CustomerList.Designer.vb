Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI

Partial Public Class CustomerList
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
        Me.table1 = New XRTable()
        Me.row1 = New XRTableRow()
        Me.cell1 = New XRTableCell()
        Me.cell2 = New XRTableCell()
        Me.cell3 = New XRTableCell()
        Me.cell4 = New XRTableCell()
        Me.Detail = New DetailBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.Customer"
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(650!, 25!)
        Me.label1.Text = "Customer List"
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.label1})
        Me.ReportHeader.HeightF = 30!
        Me.ReportHeader.Name = "ReportHeader"
        Me.table1.Name = "table1"
        Me.table1.Rows.AddRange(New XRTableRow() {Me.row1})
        Me.table1.SizeF = New SizeF(650!, 20!)
        Me.row1.Cells.AddRange(New XRTableCell() {Me.cell1, Me.cell2, Me.cell3, Me.cell4})
        Me.cell1.Text = "[BuyerName]"
        Me.cell2.Text = "[MobileNumber]"
        Me.cell3.Text = "[Address]"
        Me.cell4.Text = "[FinalBalance]"
        Me.Detail.Controls.AddRange(New XRControl() {Me.table1})
        Me.Detail.HeightF = 20!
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
    Friend WithEvents table1 As XRTable
    Friend WithEvents row1 As XRTableRow
    Friend WithEvents cell1 As XRTableCell
    Friend WithEvents cell2 As XRTableCell
    Friend WithEvents cell3 As XRTableCell
    Friend WithEvents cell4 As XRTableCell
    Friend WithEvents Detail As DetailBand
End Class
