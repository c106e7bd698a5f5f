Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.Expressions
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

Partial Public Class CashFlowReport
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim XrSummary1 As XRSummary = New XRSummary()
        Dim XrSummary2 As XRSummary = New XRSummary()
        Me.CollectionDataSource1 = New CollectionDataSource()
        Me.StartDate = New Parameter()
        Me.EndDate = New Parameter()
        Me.label1 = New XRLabel()
        Me.ReportHeader = New ReportHeaderBand()
        Me.table1 = New XRTable()
        Me.row1 = New XRTableRow()
        Me.cell1 = New XRTableCell()
        Me.cell2 = New XRTableCell()
        Me.cell3 = New XRTableCell()
        Me.cell4 = New XRTableCell()
        Me.cell5 = New XRTableCell()
        Me.cell6 = New XRTableCell()
        Me.Detail = New DetailBand()
        Me.label2 = New XRLabel()
        Me.label3 = New XRLabel()
        Me.ReportFooter = New ReportFooterBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.DailyLedgerState"
        Me.StartDate.Description = "Select Start Date"
        Me.StartDate.ExpressionBindings.AddRange(New BasicExpressionBinding() {New BasicExpressionBinding("Value", "Today()")})
        Me.StartDate.Name = "StartDate"
        Me.StartDate.Type = GetType(Date)
        Me.EndDate.Description = "Select End Date"
        Me.EndDate.ExpressionBindings.AddRange(New BasicExpressionBinding() {New BasicExpressionBinding("Value", "Today()")})
        Me.EndDate.Name = "EndDate"
        Me.EndDate.Type = GetType(Date)
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(650!, 25!)
        Me.label1.Text = "Cash Flow Report ([?StartDate!dd/MM/yy] - [?EndDate!dd/MM/yy])"
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.label1})
        Me.ReportHeader.HeightF = 30!
        Me.ReportHeader.Name = "ReportHeader"
        Me.table1.Name = "table1"
        Me.table1.Rows.AddRange(New XRTableRow() {Me.row1})
        Me.table1.SizeF = New SizeF(650!, 20!)
        Me.row1.Cells.AddRange(New XRTableCell() {Me.cell1, Me.cell2, Me.cell3, Me.cell4, Me.cell5, Me.cell6})
        Me.cell1.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[RecordDate]")})
        Me.cell1.TextFormatString = "{0:dd/MM/yyyy}"
        Me.cell2.Text = "[Ledger.AccountName]"
        Me.cell3.Text = "[InitialBalance]"
        Me.cell4.Text = "[TotalIn]"
        Me.cell5.Text = "[TotalOut]"
        Me.cell6.Text = "[ClosingBalance]"
        Me.Detail.Controls.AddRange(New XRControl() {Me.table1})
        Me.Detail.HeightF = 20!
        Me.Detail.Name = "Detail"
        Me.label2.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "sumSum([TotalIn])")})
        Me.label2.LocationFloat = New PointFloat(325!, 0!)
        Me.label2.Name = "label2"
        Me.label2.SizeF = New SizeF(108.33!, 20!)
        XrSummary1.Running = SummaryRunning.Report
        Me.label2.Summary = XrSummary1
        Me.label3.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "sumSum([TotalOut])")})
        Me.label3.LocationFloat = New PointFloat(433.33!, 0!)
        Me.label3.Name = "label3"
        Me.label3.SizeF = New SizeF(108.33!, 20!)
        XrSummary2.Running = SummaryRunning.Report
        Me.label3.Summary = XrSummary2
        Me.ReportFooter.Controls.AddRange(New XRControl() {Me.label2, Me.label3})
        Me.ReportFooter.HeightF = 25!
        Me.ReportFooter.Name = "ReportFooter"
        Me.Bands.AddRange(New Band() {Me.ReportHeader, Me.Detail, Me.ReportFooter})
        Me.ComponentStorage.AddRange(New IComponent() {Me.CollectionDataSource1})
        Me.DataSource = Me.CollectionDataSource1
        Me.FilterString = "GetDate([RecordDate]) >= ?StartDate And GetDate([RecordDate]) <= ?EndDate And ([IsMasterLedger] = True Or [Ledger.LedgerType.LedgerTypeName] <> 'UniversalCIH')"
        Me.Parameters.AddRange(New Parameter() {Me.StartDate, Me.EndDate})
        CType(Me.CollectionDataSource1, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

    Friend WithEvents CollectionDataSource1 As CollectionDataSource
    Friend WithEvents StartDate As Parameter
    Friend WithEvents EndDate As Parameter
    Friend WithEvents label1 As XRLabel
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents table1 As XRTable
    Friend WithEvents row1 As XRTableRow
    Friend WithEvents cell1 As XRTableCell
    Friend WithEvents cell2 As XRTableCell
    Friend WithEvents cell3 As XRTableCell
    Friend WithEvents cell4 As XRTableCell
    Friend WithEvents cell5 As XRTableCell
    Friend WithEvents cell6 As XRTableCell
    Friend WithEvents Detail As DetailBand
    Friend WithEvents label2 As XRLabel
    Friend WithEvents label3 As XRLabel
    Friend WithEvents ReportFooter As ReportFooterBand
End Class
