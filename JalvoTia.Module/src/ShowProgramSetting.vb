' Provides two actions over stored data. The popup action opens the first ProgramSettings record
' for editing, creating one with defaults if none exists. The other action deletes duplicate
' Products records. Each handler creates its own object space. The popup passes its space on to
' the detail view, while the cleanup action commits and disposes its own.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Public Class ShowProgramSetting
    Public Sub New()
        MyBase.New()
        ' This call is required by the  Windows Form Designer.
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub PopupWindowShowAction1_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles PopupWindowShowAction1.CustomizePopupWindowParams
        Dim objects = Application.CreateObjectSpace
        ' A Nothing criteria returns the first stored settings object. The defaults below are
        ' applied only when no record exists yet.
        Dim setting = objects.FindObject(Of ProgramSettings)(Nothing)
        If setting Is Nothing Then
            setting = objects.CreateObject(Of ProgramSettings)
            setting.PrintInvoiceOption = ProgramSettings.invoiceprintoption.OnlyShow
            setting.EnableSMSOnInvoice = False
            setting.EnableSMSOnCustomerPayment = False
            setting.FromAddress = "My Business"
            setting.InvoiceDisplayName = "Invoice"
            setting.ReceiptDisplayName = "PaymentReceiptFinal"
            setting.BookingDisplayName = "AdvanceBookingReport"
            setting.IOUTokenDisplayName = "IOU Coupon"
            setting.BarcodeReportDisplayName = "Print Barcode"
            setting.AutoProductID = False
            setting.ServerString = ""
            setting.SellRecordAutomationInInvoice = True
            setting.AutoBarcodeIDForProducts = True
            setting.RewardPointPercentage = 2.0
            setting.Save()
        End If
        Dim det = Application.CreateDetailView(objects, setting)
        det.ViewEditMode = ViewEditMode.Edit
        Me.Window.View.CurrentObject = setting
        e.View = det
    End Sub

    Private Sub RemoveDuplicates_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles RemoveDuplicates.Execute

        Dim obs = Application.CreateObjectSpace
        Dim allproducts = obs.GetObjects(Of Products)
        Dim data As New List(Of Products)
        Dim delete As New List(Of Products)
        For Each item In allproducts
            ' Products are duplicates when ProdID, SellRate and Name all match. The first one
            ' found is kept and later ones are marked for deletion, so three identical products
            ' leave one kept and two deleted. The Exists scan makes this quadratic in the number
            ' of products.
            If data.Exists(Function(x) x.ProdID = item.ProdID And x.SellRate = item.SellRate And x.Name = item.Name) = False Then
                data.Add(item)
            Else : delete.Add(item)
            End If
        Next
        allproducts.Clear()
        allproducts = Nothing
        data.Clear()
        data = Nothing
        ' Deletion runs after the scan, so the collection being iterated is not changed during
        ' iteration.
        For Each item In delete
            obs.Delete(item)
        Next
        ' Nothing is removed from storage until this commit.
        obs.CommitChanges()
        obs.Refresh()
        obs.Dispose()
    End Sub
End Class
