Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI

Partial Public Class LedgerTransactionReport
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
        Dim XrSummary3 As XRSummary = New XRSummary()
        Dim XrSummary4 As XRSummary = New XRSummary()
        Me.CollectionDataSource1 = New CollectionDataSource()
        Me.label1 = New XRLabel()
        Me.ReportHeader = New ReportHeaderBand()
        Me.table1 = New XRTable()
        Me.row1 = New XRTableRow()
        Me.cell1 = New XRTableCell()
        Me.cell2 = New XRTableCell()
        Me.cell3 = New XRTableCell()
        Me.cell4 = New XRTableCell()
        Me.label2 = New XRLabel()
        Me.Detail = New DetailBand()
        Me.label3 = New XRLabel()
        Me.label4 = New XRLabel()
        Me.label5 = New XRLabel()
        Me.ReportFooter = New ReportFooterBand()
        CType(Me.CollectionDataSource1, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        Me.CollectionDataSource1.Name = "CollectionDataSource1"
        Me.CollectionDataSource1.ObjectTypeName = "JalvoTia.Module.LedgerTransaction"
        Me.label1.LocationFloat = New PointFloat(0!, 0!)
        Me.label1.Multiline = True
        Me.label1.Name = "label1"
        Me.label1.SizeF = New SizeF(650!, 40!)
        Me.label1.Text = "Ledger Transactions" & vbCrLf & "[LedgerName]   Opening balance: [PreviousBalance]"
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.label1})
        Me.ReportHeader.HeightF = 45!
        Me.ReportHeader.Name = "ReportHeader"
        Me.table1.Name = "table1"
        Me.table1.Rows.AddRange(New XRTableRow() {Me.row1})
        Me.table1.SizeF = New SizeF(520!, 20!)
        Me.row1.Cells.AddRange(New XRTableCell() {Me.cell1, Me.cell2, Me.cell3, Me.cell4})
        Me.cell1.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[TransactionDate]")})
        Me.cell1.TextFormatString = "{0:dd/MM/yyyy}"
        Me.cell2.Text = "[TransactionDetails]"
        Me.cell3.Text = "[Debit]"
        Me.cell4.Text = "[Credit]"
        Me.label2.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[PreviousBalance] + sumSum([Balance])")})
        Me.label2.LocationFloat = New PointFloat(520!, 0!)
        Me.label2.Name = "label2"
        Me.label2.SizeF = New SizeF(130!, 20!)
        XrSummary1.Running = SummaryRunning.Report
        Me.label2.Summary = XrSummary1
        Me.Detail.Controls.AddRange(New XRControl() {Me.table1, Me.label2})
        Me.Detail.HeightF = 20!
        Me.Detail.Name = "Detail"
        Me.label3.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "sumSum([Debit])")})
        Me.label3.LocationFloat = New PointFloat(260!, 0!)
        Me.label3.Name = "label3"
        Me.label3.SizeF = New SizeF(130!, 20!)
        XrSummary2.Running = SummaryRunning.Report
        Me.label3.Summary = XrSummary2
        Me.label4.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "sumSum([Credit])")})
        Me.label4.LocationFloat = New PointFloat(390!, 0!)
        Me.label4.Name = "label4"
        Me.label4.SizeF = New SizeF(130!, 20!)
        XrSummary3.Running = SummaryRunning.Report
        Me.label4.Summary = XrSummary3
        Me.label5.ExpressionBindings.AddRange(New ExpressionBinding() {New ExpressionBinding("BeforePrint", "Text", "[PreviousBalance] + sumSum([Balance])")})
        Me.label5.LocationFloat = New PointFloat(520!, 0!)
        Me.label5.Name = "label5"
        Me.label5.SizeF = New SizeF(130!, 20!)
        XrSummary4.Running = SummaryRunning.Report
        Me.label5.Summary = XrSummary4
        Me.ReportFooter.Controls.AddRange(New XRControl() {Me.label3, Me.label4, Me.label5})
        Me.ReportFooter.HeightF = 25!
        Me.ReportFooter.Name = "ReportFooter"
        Me.Bands.AddRange(New Band() {Me.ReportHeader, Me.Detail, Me.ReportFooter})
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
    Friend WithEvents label2 As XRLabel
    Friend WithEvents Detail As DetailBand
    Friend WithEvents label3 As XRLabel
    Friend WithEvents label4 As XRLabel
    Friend WithEvents label5 As XRLabel
    Friend WithEvents ReportFooter As ReportFooterBand
End Class
