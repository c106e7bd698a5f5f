' Adds a list-view action to sell invoices that texts the customer a summary of an invoice. On
' execution it takes the first selected invoice and a ProgramSettings object, then fills the
' amount placeholders in the settings' message template. It sends the text through SendSMS with
' the settings' API connection string and shows any result other than "Success" in a message box.
Imports DevExpress.ExpressApp

Public Class SendSMSonInvoice
    Inherits ViewController

    Private components As System.ComponentModel.IContainer
    Friend WithEvents SendSMSNow As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        SendSMSNow = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        SendSMSNow.Caption = "Send SMSNow"
        SendSMSNow.ConfirmationMessage = Nothing
        SendSMSNow.Id = "SendSMSNow"
        SendSMSNow.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        SendSMSNow.TargetViewId = "SellInvoice_ListView"
        SendSMSNow.TargetViewType = ViewType.ListView
        SendSMSNow.ToolTip = Nothing
        SendSMSNow.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        Actions.Add(SendSMSNow)
    End Sub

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

    Private Sub SendSMSNow_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles SendSMSNow.Execute
        ' Only the first selected invoice is sent; any others in the selection are ignored.
        Dim obj As SellInvoice = CType(e.SelectedObjects(0), SellInvoice)
        ' With no criteria, FindObject returns whichever ProgramSettings object it finds first.
        Dim ProgramSetting As ProgramSettings = ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        ' No message is sent when the mobile number is Nothing, empty or the placeholder "0000".
        If (obj.Customer.MobileNumber IsNot Nothing AndAlso obj.Customer.MobileNumber <> "0000") AndAlso obj.Customer.MobileNumber <> "" Then
            'SMS.
            Dim SMStextForThisInvoice As String = ProgramSetting.SMSTextForInvoice
            ' Amounts use "0.##", which gives at most two decimals and drops trailing zeros.
            ' For example, 125.456 becomes "125.46", 125.50 becomes "125.5" and 0 becomes "0".
            SMStextForThisInvoice = SMStextForThisInvoice.Replace("{InvoiceTotal}", Format(obj.TotalWithVAT, "0.##"))
            SMStextForThisInvoice = SMStextForThisInvoice.Replace("{InvoiceDeposit}", Format(obj.Deposit, "0.##"))
            SMStextForThisInvoice = SMStextForThisInvoice.Replace("{InvoiceDue}", Format(obj.Due, "0.##"))
            ' The balance placeholder comes from the customer's FinalBalance, not from this
            ' invoice.
            SMStextForThisInvoice = SMStextForThisInvoice.Replace("{CustomerBalance}", Format(obj.Customer.FinalBalance, "0.##"))

            Dim sms As New SendSMS()
            Dim SendSMSResult As String = sms.StartSending(ProgramSetting.SMSApiConnectionString, obj.Customer.MobileNumber, SMStextForThisInvoice)
            ' Only the exact string "Success" counts as sent; anything else returned is shown to
            ' the user as is.
            If SendSMSResult <> "Success" Then
                MsgBox(SendSMSResult)
            End If
        End If

    End Sub
End Class
