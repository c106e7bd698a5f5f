' Prints a product return with the report named in the program settings, following the print
' option stored there. PrintReport stops at once when printing is switched off. Otherwise it loads
' the report, filters its data source to the given return's key and prepares it through the
' reports module. It then either shows a modal preview or prints without one. While the preview is
' open, Enter in its plain or ribbon form prints through the same tool.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms

Public Class WinPrintSaleReturnViewController
    ''' <summary>
    ''' Holds the tool of the current preview so the key handlers can print it.
    ''' </summary>
    Private printtool As DevExpress.XtraReports.UI.ReportPrintTool

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
    Protected Overrides Sub PrintReport(oreturn As ProductReturn)
        Dim osettings As ProgramSettings = Me.ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        ' Checked before loading anything, so with printing off no report is looked up in storage.
        If osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.DoNotPrint Then
            Exit Sub
        End If
        Dim reportData As IReportDataV2 = Me.ObjectSpace.FindObject(Of DevExpress.Persistent.BaseImpl.ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", osettings.SaleReturnReportDisplayName))
        Dim report As XtraReport = ReportDataProvider.ReportsStorage.LoadReport(reportData)
        Dim target As ISupportCriteria = CType(report.DataSource, ISupportCriteria)
        ' Only rows whose Oid equals this return's key reach the report.
        target.Criteria = CriteriaOperator.Parse("Oid=?", oreturn.Oid)
        Dim module_ As ReportsModuleV2 = ReportsModuleV2.FindReportsModule(Me.Application.Modules)
        If (module_ IsNot Nothing) AndAlso (module_.ReportsDataSourceHelper IsNot Nothing) Then
            module_.ReportsDataSourceHelper.SetupBeforePrint(report)
            If osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.OnlyShow Then
                printtool = New DevExpress.XtraReports.UI.ReportPrintTool(report)
                printtool.PreviewForm.KeyPreview = True
                printtool.PreviewRibbonForm.KeyPreview = True
                AddHandler printtool.PreviewForm.KeyDown, AddressOf printtool_keydown
                AddHandler printtool.PreviewRibbonForm.KeyDown, AddressOf printtoolribbon_keydown
                printtool.ShowPreviewDialog()
                ' Closed, the preview's forms and their handlers go with the tool.
                printtool.Dispose()
            ElseIf osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.SilentPrint Then
                report.Print("")
            End If
        End If
    End Sub
    Private Sub printtoolribbon_keydown(sender As Object, e As KeyEventArgs)
        ' Enter prints the previewed report with the tool's Print method, which does not open a
        ' print dialog.
        If e.KeyCode = Keys.Enter Then
            printtool.Print()
        End If
    End Sub
    Private Sub printtool_keydown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            printtool.Print()
        End If
    End Sub
End Class
