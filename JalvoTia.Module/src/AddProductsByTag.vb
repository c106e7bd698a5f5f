' Adds order lines for the products whose sales tag contains a tag typed into a popup. The
' parameters handler shows a new CollectProductTag in its own object space. On accept, the execute
' handler queries matching products in the view's object space and checks the current grid. A
' product already on a row gets its Quantity raised by one. Otherwise a new line of the type
' matching the view Id is added with quantity 1.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo
Imports System.ComponentModel


Partial Public Class AddProductsByTag
    Inherits ViewController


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
        MyBase.OnDeactivated()
    End Sub

    Private Sub AddProductByTag_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles AddProductByTag.Execute
        Dim objects As IObjectSpace = View.ObjectSpace
        Dim SelectedTag As CollectProductTag = CType(e.PopupWindowViewCurrentObject, CollectProductTag)
        ' An empty tag stops here with a message, before any query or grid change is made.
        If SelectedTag.ProductTag = "" Then
            Application.ShowViewStrategy.ShowMessage("No tag inserted. Existing...", InformationType.Success, 3000, InformationPosition.Bottom)
            Exit Sub
        End If
        Dim TagName As String = SelectedTag.ProductTag
        ' Contains matches the tag anywhere inside SalesTag, so a tag "oil" also picks a product
        ' tagged "coconut oil".
        Dim ObjProds As IList(Of Products) = objects.GetObjects(Of Products)(CriteriaOperator.Parse("Contains([SalesTag], ?)", TagName))
        ' The view must be a ListView shown by a grid list editor, because the duplicate check
        ' reads the grid's rows.
        Dim grid As GridListEditor = TryCast(CType(View, ListView).Editor, GridListEditor)
        Dim gridView As XafGridView = grid.GridView
        Dim qty As Double
        Dim QtyIncrement As Boolean = False
        Dim rowNum As Integer = 0
        For Each prod As Products In ObjProds
            ' This is a linear scan of the data rows. The first row whose Products cell has the
            ' same Oid wins, and its index and current quantity are kept for the update below.
            For i As Integer = 0 To gridView.DataRowCount - 1
                Dim prodID As Products = CType(gridView.GetRowCellValue(i, "Products"), Products)
                ' The ?. turns a row with no product into a comparison that is not true, so that
                ' row is skipped.
                If (prod.Oid = prodID?.Oid) Then
                    qty = gridView.GetRowCellValue(i, "Quantity")
                    QtyIncrement = True
                    rowNum = i
                    Exit For
                End If
            Next
            ' For example, a row holding Quantity 2 becomes 3. The flag is then reset so the next
            ' product starts with no match.
            If QtyIncrement Then
                gridView.SetRowCellValue(rowNum, "Quantity", qty + 1)
                QtyIncrement = False
            Else
                ' The line type and its price source depend on the view Id. Sell, product return
                ' and advance booking lines copy SellRate and Discount, while purchase and
                ' return-to-dealer lines take LPR as Rate. An Id not listed here adds nothing for
                ' an unmatched product.
                Select Case Me.View.Id
                    Case "SellInvoice_SellRecords_ListView"
                        Dim newSellRecord As SellRecord = objects.CreateObject(Of SellRecord)()
                        newSellRecord.Products = objects.GetObject(Of Products)(prod)
                        newSellRecord.Quantity = 1
                        newSellRecord.SellRate = prod.SellRate
                        newSellRecord.Discount = prod.Discount
                        CType(Me.View, ListView).CollectionSource.Add(newSellRecord)
                    Case "PurchaseMemo_BuyRecords_ListView"
                        Dim newBuyRecord As BuyRecords = objects.CreateObject(Of BuyRecords)()
                        newBuyRecord.Products = objects.GetObject(Of Products)(prod)
                        newBuyRecord.Quantity = 1
                        newBuyRecord.Rate = prod.LPR
                        CType(Me.View, ListView).CollectionSource.Add(newBuyRecord)
                    Case "ProductReturn_ProductReturnLines_ListView"
                        Dim newRecord As ProductReturnLines = objects.CreateObject(Of ProductReturnLines)()
                        newRecord.Products = objects.GetObject(Of Products)(prod)
                        newRecord.Quantity = 1
                        newRecord.Rate = prod.SellRate
                        newRecord.Discount = prod.Discount
                        CType(Me.View, ListView).CollectionSource.Add(newRecord)
                    Case "AdvanceBooking_AdvanceBookingLines_ListView"
                        Dim newRecord As AdvanceBookingLines = objects.CreateObject(Of AdvanceBookingLines)()
                        newRecord.Products = objects.GetObject(Of Products)(prod)
                        newRecord.Quantity = 1
                        newRecord.Rate = prod.SellRate
                        newRecord.Discount = prod.Discount
                        CType(Me.View, ListView).CollectionSource.Add(newRecord)
                    Case "ReturntoDealer_ReturnToDealerLines_ListView"
                        Dim newRecord As ReturnToDealerLines = objects.CreateObject(Of ReturnToDealerLines)()
                        newRecord.Products = objects.GetObject(Of Products)(prod)
                        newRecord.Quantity = 1
                        newRecord.Rate = prod.LPR
                        CType(Me.View, ListView).CollectionSource.Add(newRecord)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the popup's content as an editable detail view over a new object space, so typing a
    ''' tag never touches the list view's object space.
    ''' </summary>
    Private Sub AddProductByTag_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles AddProductByTag.CustomizePopupWindowParams
        Dim _os As IObjectSpace = Application.CreateObjectSpace(GetType(CollectProductTag))
        Dim _tag As CollectProductTag = _os.CreateObject(Of CollectProductTag)()
        Dim _detailview As DetailView = Application.CreateDetailView(_os, _tag)
        _detailview.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
        e.View = _detailview

    End Sub
End Class
