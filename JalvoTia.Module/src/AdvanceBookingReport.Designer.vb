Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.Expressions
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

Partial Public Class AdvanceBookingReport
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
        Me.oid = New Parameter()
        Me.label1 = New XRLabel()
        Me.ReportHeader = New ReportHeaderBand()
        Me.label2 = New XRLabel()
        Me.Detail = New DetailBand()
        Me.table1 = New XRTable()
        Me.row1 = New XRTableRow()
        Me.cell1 = New XRTableCell()
        Me.cell2 = New XRTableCell()
        Me.cell3 = New XRTableCell()
        Me.cell4 = New XRTableCell()
        Me.Detail1 = New DetailBand()
        Me.label3 = New XRLabel()
        Me.ReportFooter1 = New ReportFooterBand()
        Me.DetailReport = New DetailReportBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.CriteriaString = "[Oid] = ?oid"
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.AdvanceBooking"
        Me.oid.Description = "Advance booking Oid"
        Me.oid.Name = "oid"
        Me.oid.Type = GetType(System.Guid)
        Me.oid.ValueInfo = "00000000-0000-0000-0000-000000000000"
        Me.oid.Visible = False
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(650!, 25!)
        Me.label1.Text = "Advance Booking"
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.label1})
        Me.ReportHeader.HeightF = 30!
        Me.ReportHeader.Name = "ReportHeader"
        Me.label2.LocationFloat = New PointFloat(0!, 0!)
        Me.label2.Multiline = True
        Me.label2.Name = "label2"
        Me.label2.SizeF = New SizeF(650!, 36!)
        Me.label2.Text = "Memo: [MemoID]   Customer: [Customer.BuyerName] [Customer.MobileNumber]" & vbCrLf & "Date: [BookingDate!dd/MM/yyyy]"
        Me.Detail.Controls.AddRange(New XRControl() {Me.label2})
        Me.Detail.HeightF = 41!
        Me.Detail.Name = "Detail"
        Me.table1.Name = "table1"
        Me.table1.Rows.AddRange(New XRTableRow() {Me.row1})
        Me.table1.SizeF = New SizeF(650!, 20!)
        Me.row1.Cells.AddRange(New XRTableCell() {Me.cell1, Me.cell2, Me.cell3, Me.cell4})
        Me.cell1.Text = "[Products.Name]"
        Me.cell2.Text = "[Quantity]"
        Me.cell3.Text = "[Rate]"
        Me.cell4.Text = "[Total]"
        Me.Detail1.Controls.AddRange(New XRControl() {Me.table1})
        Me.Detail1.HeightF = 20!
        Me.Detail1.Name = "Detail1"
        Me.label3.LocationFloat = New PointFloat(325!, 0!)
        Me.label3.Multiline = True
        Me.label3.Name = "label3"
        Me.label3.SizeF = New SizeF(325!, 72!)
        Me.label3.Text = "Discount: [AdvanceBooking.Discount]" & vbCrLf & "Total: [AdvanceBooking.Total]" & vbCrLf & "Advance: [AdvanceBooking.Deposit]" & vbCrLf & "Due: [AdvanceBooking.Due]"
        Me.ReportFooter1.Controls.AddRange(New XRControl() {Me.label3})
        Me.ReportFooter1.HeightF = 77!
        Me.ReportFooter1.Name = "ReportFooter1"
        Me.DetailReport.Bands.AddRange(New Band() {Me.Detail1, Me.ReportFooter1})
        Me.DetailReport.DataMember = "AdvanceBookingLines"
        Me.DetailReport.DataSource = Me.CollectionDataSource1
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        Me.Bands.AddRange(New Band() {Me.ReportHeader, Me.Detail, Me.DetailReport})
        Me.ComponentStorage.AddRange(New IComponent() {Me.CollectionDataSource1})
        Me.DataSource = Me.CollectionDataSource1
        Me.Parameters.AddRange(New Parameter() {Me.oid})
        CType(Me.CollectionDataSource1, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

    Friend WithEvents CollectionDataSource1 As CollectionDataSource
    Friend WithEvents oid As Parameter
    Friend WithEvents label1 As XRLabel
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents label2 As XRLabel
    Friend WithEvents Detail As DetailBand
    Friend WithEvents table1 As XRTable
    Friend WithEvents row1 As XRTableRow
    Friend WithEvents cell1 As XRTableCell
    Friend WithEvents cell2 As XRTableCell
    Friend WithEvents cell3 As XRTableCell
    Friend WithEvents cell4 As XRTableCell
    Friend WithEvents Detail1 As DetailBand
    Friend WithEvents label3 As XRLabel
    Friend WithEvents ReportFooter1 As ReportFooterBand
    Friend WithEvents DetailReport As DetailReportBand
End Class
