Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI

''' <summary>
''' Prints the booking report for an advance booking. Every print option except DoNotPrint
''' leads to the preview dialog.
''' </summary>
Public Class WinPrintBookingViewController
    Inherits AdvanceBookingToTransaction


    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub


    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub


    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Protected Overrides Sub PrintBooking(ByVal advbooking As AdvanceBooking)
        ' Uses the first ProgramSettings record found. One must exist, or reading the print
        ' option fails on Nothing.
        Dim osettings As ProgramSettings = Me.ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        If osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.DoNotPrint Then
            Return
        End If
        ' The report template is chosen by the display name stored in settings.
        Dim reportData As IReportDataV2 = ObjectSpace.FindObject(Of ReportDataV2)(DevExpress.Data.Filtering.CriteriaOperator.Parse("[DisplayName] = ?", osettings.BookingDisplayName))
        Dim report As XtraReport = ReportDataProvider.ReportsStorage.LoadReport(reportData)

        ' The booking report must declare a parameter named "oid". It selects the one booking
        ' to show.
        report.Parameters("oid").Value = advbooking.Oid

        Dim rep As ReportsModuleV2 = ReportsModuleV2.FindReportsModule(Me.Application.Modules)
        ' Without the reports module or its data source helper, nothing is shown.
        If rep IsNot Nothing AndAlso rep.ReportsDataSourceHelper IsNot Nothing Then
            rep.ReportsDataSourceHelper.SetupBeforePrint(report)
            report.ShowPreviewDialog()
        End If
    End Sub

End Class
