' Lets the user print a credit token for the selected customer when the shop owes that customer
' money. The action handler checks the customer's final balance and reads the report's display
' name from the program settings. It loads that report from storage in its own report object space
' and passes the customer's key as a parameter. It then opens a modal preview through the reports
' module and disposes of the report object space afterwards.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.XtraReports.UI

Public Class ProductReturnToken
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


    Private Sub ProductReturnToken_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles CustomerCreditToken.Execute
        Dim osettings As ProgramSettings = View.ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        Dim ocust As Customer = e.SelectedObjects(0)
        ' A zero or negative final balance means nothing is owed, so no report is loaded.
        If ocust.FinalBalance <= 0 Then
            MsgBox("I owe nothing to you.")
        Else
            Dim reportObjectSpace = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(DevExpress.Persistent.BaseImpl.ReportDataV2))
            Dim reportData As IReportDataV2 = reportObjectSpace.FindObject(Of DevExpress.Persistent.BaseImpl.ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", osettings.IOUTokenDisplayName))
            Dim report As XtraReport = ReportDataProvider.ReportsStorage.LoadReport(reportData)
            ' The customer's key reaches the report only through the CustomerOid parameter; no
            ' criteria are set on its data source.
            report.Parameters("CustomerOid").Value = ocust.Oid

            Dim module_ As ReportsModuleV2 = ReportsModuleV2.FindReportsModule(Application.Modules)
            If (module_ IsNot Nothing) AndAlso (module_.ReportsDataSourceHelper IsNot Nothing) Then
                module_.ReportsDataSourceHelper.SetupBeforePrint(report)
                report.ShowPreviewDialog()
            End If
            reportObjectSpace.Dispose()
        End If
    End Sub
End Class
