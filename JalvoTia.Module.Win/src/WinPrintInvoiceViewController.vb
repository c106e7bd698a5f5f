' Prints or previews the sell-invoice report and then may text the customer, with both steps
' driven by the ProgramSettings record. PrintReport loads the report named by InvoiceDisplayName
' and narrows its data source to the invoice's Oid. The reports module then prepares the report,
' and PrintInvoiceOption decides whether it opens in a keyboard-enabled preview or prints without
' one. The printtool field is shared with the two KeyDown handlers, so Enter inside the preview
' prints the report on screen. The SMS step runs after printing whatever the print option.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class WinPrintInvoiceViewController
    Inherits PrintReportViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Assigned anew for each OnlyShow preview; the KeyDown handlers read it, so it must be set
    ''' before the preview opens.
    ''' </summary>
    Private printtool As ReportPrintTool

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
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

    Protected Overrides Sub PrintReport(ByVal osellinvoice As SellInvoice)
        ' The first ProgramSettings object found is used, and every branch below reads from it.
        Dim osettings As ProgramSettings = Me.ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        If osettings.PrintInvoiceOption <> ProgramSettings.invoiceprintoption.DoNotPrint Then
            ' The report is matched on display name, so the setting must equal a stored report's
            ' DisplayName exactly.
            Dim reportData As IReportDataV2 = ObjectSpace.FindObject(Of ReportDataV2)(DevExpress.Data.Filtering.CriteriaOperator.Parse("[DisplayName] = ?", osettings.InvoiceDisplayName))
            Dim report As XtraReport = ReportDataProvider.ReportsStorage.LoadReport(reportData)

            ' Filtering the data source by Oid limits the report to this one invoice rather than
            ' every stored invoice.
            Dim criteriable = CType(report.DataSource, DevExpress.Persistent.Base.ReportsV2.ISupportCriteria)
            criteriable.Criteria = DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", osellinvoice.Oid)

            Dim rep As ReportsModuleV2 = ReportsModuleV2.FindReportsModule(Me.Application.Modules)
            ' Without the reports module or its data source helper, nothing is shown or printed,
            ' but the SMS step below still runs.
            If rep IsNot Nothing AndAlso rep.ReportsDataSourceHelper IsNot Nothing Then
                rep.ReportsDataSourceHelper.SetupBeforePrint(report)

                If osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.OnlyShow Then
                    printtool = New ReportPrintTool(report, False)
                    ' With KeyPreview on, the form sees a key press before the focused control
                    ' does, which is what lets the handlers catch Enter; the plain and ribbon
                    ' preview forms get the same wiring.
                    printtool.PreviewForm.KeyPreview = True
                    printtool.PreviewRibbonForm.KeyPreview = True
                    AddHandler printtool.PreviewForm.KeyDown, AddressOf printtool_keydown
                    AddHandler printtool.PreviewRibbonForm.KeyDown, AddressOf printtoolribbon_keydown
                    printtool.ShowPreviewDialog()
                    ' Closed, the preview's forms and their handlers go with the tool.
                    printtool.Dispose()
                ElseIf osettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.SilentPrint Then
                    report.Print()
                End If
            End If
        End If
        ' Runs after any print option, DoNotPrint included.
        If osettings.EnableSMSOnInvoice Then
            ' A mobile number that is Nothing, empty or "0000" means no message is sent.
            If osellinvoice.Customer.MobileNumber IsNot Nothing AndAlso osellinvoice.Customer.MobileNumber <> "0000" AndAlso osellinvoice.Customer.MobileNumber <> "" Then

                Dim textsms As String = osettings.SMSTextForInvoice
                ' "0.##" rounds to two decimals and drops trailing zeros: 1234.567 gives
                ' "1234.57", 12.5 gives "12.5" and 0 gives "0". A placeholder missing from the
                ' template has no effect.
                textsms = textsms.Replace("{InvoiceTotal}", Format(osellinvoice.TotalWithVAT, "0.##"))
                textsms = textsms.Replace("{InvoiceDeposit}", Format(osellinvoice.Deposit, "0.##"))
                textsms = textsms.Replace("{InvoiceDue}", Format(osellinvoice.Due, "0.##"))
                textsms = textsms.Replace("{CustomerBalance}", Format(osellinvoice.Customer.FinalBalance, "0.##"))

                Dim objsendsms As New SendSMS
                Dim smsresult As String = objsendsms.StartSending(osettings.SMSApiConnectionString, osellinvoice.Customer.MobileNumber, textsms)
                ' Any result other than the exact string "Success" is shown to the user as
                ' returned, and the method then ends normally.
                If smsresult <> "Success" Then
                    MsgBox(smsresult)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enter in the ribbon preview prints through printtool, the same report that is on screen.
    ''' </summary>
    Private Sub printtoolribbon_keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            printtool.Print()
        End If
    End Sub


    ''' <summary>
    ''' Enter in the plain preview form prints the report held in printtool.
    ''' </summary>
    Private Sub printtool_keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            printtool.Print()
        End If
    End Sub


End Class
