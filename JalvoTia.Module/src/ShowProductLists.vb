' Lets the user pick products from a popup list and adds them to the line grid of the current
' document list view: sell records, buy records, product returns, advance bookings or returns to
' dealer. CustomizePopupWindowParams shows the products in their own object space. Execute matches
' each selected product against the grid rows by Oid. A product that is already present gets its
' Quantity raised by one through the grid. Otherwise a new line of the type matching the view Id
' is created in the view's object space and added to its collection source.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.ExpressApp.Model
Imports System.Reflection


Partial Public Class ShowProductLists
    Inherits ViewController
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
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
    ''' <summary>
    ''' Execute expects the current view to be a list view with a grid list editor, because it reads
    ''' and writes cells through the grid view.
    ''' </summary>
    Private Sub ShowProductList_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles ShowProductList.Execute
        Dim ExistingQuantity As Double
        Dim SelectedObjects As System.Collections.IList = e.PopupWindowViewSelectedObjects
        Dim os As IObjectSpace = View.ObjectSpace
        Dim found As Boolean = False
        Dim RowIndex = 0
        Dim ListEditor1 As DevExpress.ExpressApp.Win.Editors.GridListEditor = TryCast(CType(Me.View, ListView).Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)
        Dim View1 As DevExpress.ExpressApp.Win.Editors.XafGridView = ListEditor1.GridView

        ' found is reset for every product, so a match for one product does not carry over to the
        ' next.
        For Each SelectedRecord As Products In SelectedObjects
            found = False
            For i As Integer = 0 To View1.DataRowCount - 1
                ' Products are compared by Oid because the selected ones belong to the popup's
                ' object space and are different instances from those in the grid. Rows with an
                ' empty Products cell give no match, and the search stops at the first matching
                ' row.
                If SelectedRecord.Oid = DirectCast(View1.GetRowCellValue(i, "Products"), Products)?.Oid Then
                    ExistingQuantity = View1.GetRowCellValue(i, "Quantity")
                    found = True
                    RowIndex = i
                    Exit For
                End If
            Next i
            If found = True Then
                ' For example, a product already on a row with Quantity 3 is set to 4.
                View1.SetRowCellValue(RowIndex, "Quantity", ExistingQuantity + 1)
            Else
                ' The view Id decides the line type and where its rate comes from. Sell, product
                ' return and booking lines take SellRate and Discount, while buy and dealer return
                ' lines take LPR and no discount. Any other view Id adds nothing.
                Select Case Me.View.Id
                    Case "SellInvoice_SellRecords_ListView"
                        Dim NewSellRecord As SellRecord = os.CreateObject(Of SellRecord)()
                        ' The selected product is re-fetched into the view's object space, so the
                        ' new line refers to an object that this space owns.
                        NewSellRecord.Products = os.GetObject(Of Products)(SelectedRecord)
                        NewSellRecord.Quantity = 1
                        NewSellRecord.SellRate = SelectedRecord.SellRate
                        NewSellRecord.Discount = SelectedRecord.Discount
                        CType(Me.View, ListView).CollectionSource.Add(NewSellRecord)
                    Case "PurchaseMemo_BuyRecords_ListView"
                        Dim NewBuyRecord As BuyRecords = os.CreateObject(Of BuyRecords)()
                        NewBuyRecord.Products = os.GetObject(Of Products)(SelectedRecord)
                        NewBuyRecord.Quantity = 1
                        NewBuyRecord.Rate = SelectedRecord.LPR
                        CType(Me.View, ListView).CollectionSource.Add(NewBuyRecord)
                    Case "ProductReturn_ProductReturnLines_ListView"
                        Dim NewReturnLine As ProductReturnLines = os.CreateObject(Of ProductReturnLines)()
                        NewReturnLine.Products = os.GetObject(Of Products)(SelectedRecord)
                        NewReturnLine.Quantity = 1
                        NewReturnLine.Rate = SelectedRecord.SellRate
                        NewReturnLine.Discount = SelectedRecord.Discount
                        CType(Me.View, ListView).CollectionSource.Add(NewReturnLine)
                    Case "AdvanceBooking_AdvanceBookingLines_ListView"
                        Dim NewBookingLine As AdvanceBookingLines = os.CreateObject(Of AdvanceBookingLines)()
                        NewBookingLine.Products = os.GetObject(Of Products)(SelectedRecord)
                        NewBookingLine.Quantity = 1
                        NewBookingLine.Rate = SelectedRecord.SellRate
                        NewBookingLine.Discount = SelectedRecord.Discount
                        CType(Me.View, ListView).CollectionSource.Add(NewBookingLine)
                    Case "ReturntoDealer_ReturnToDealerLines_ListView"
                        Dim NewReturnLine As ReturnToDealerLines = os.CreateObject(Of ReturnToDealerLines)()
                        NewReturnLine.Products = os.GetObject(Of Products)(SelectedRecord)
                        NewReturnLine.Quantity = 1
                        NewReturnLine.Rate = SelectedRecord.LPR
                        CType(Me.View, ListView).CollectionSource.Add(NewReturnLine)
                End Select
            End If
        Next

    End Sub
    Private Sub ShowProductList_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles ShowProductList.CustomizePopupWindowParams
        Dim cs As CollectionSourceBase = Application.CreateCollectionSource(Application.CreateObjectSpace(GetType(Products)), GetType(Products), "Products_ListView_SellRecords")
        e.View = Application.CreateListView("Products_ListView_SellRecords", cs, True)
    End Sub
End Class
