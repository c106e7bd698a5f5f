' Bulk-edits sales documents from toolbar actions and builds sale invoices from bookings. Most
' actions read a number from an InputBox under On Error Resume Next, then copy it into every line
' of the current document or into the document's own Discount field. Each handler casts
' View.CurrentObject or the first selected object to the one type it expects (sell invoice,
' product return or advance booking), so each action has to be shown only on views of that type.
' Other actions recompute customer balance fields, copy a booking into a new invoice, and record a
' petty cash expense through a popup.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering

Public Class SellInvoiceDiscount
    Inherits ViewController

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

    Private Sub ApplyDiscount_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyDiscount.Execute
        ' A cancelled or non-numeric entry makes the conversion fail, and execution continues with
        ' temp still 0 and the error in Err.
        On Error Resume Next
        Dim temp As System.Double = CType(InputBox("Enter Discount for products.", "Apply Discount", 5), System.Double)
        ' A negative entry or a failed conversion stops here; a zero entry is applied and clears
        ' the discount on every line.
        If temp < 0 OrElse Err.Number <> 0 Then
            Exit Sub
        End If

        ' Every SellRecord gets the same value and its own discount is overwritten; entering 5
        ' sets Discount to 5 on each line.
        Dim CurrentInvoice As SellInvoice = View.CurrentObject

        For Each lines As SellRecord In CurrentInvoice.SellRecords
            lines.Discount = temp
        Next
    End Sub

    ''' <summary>
    ''' Proposes the fractional part of the invoice Total as the default fix amount.
    ''' </summary>
    Private Sub FixDiscount_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles FixDiscount.Execute
        Dim CurrentInvoice As SellInvoice = View.CurrentObject
        Dim strA() As String
        ' Only a period is treated as the separator; a Total of 1234.75 splits into "1234" and
        ' "75", giving the default ".75", while 1200 gives one part and the default "0".
        strA = CurrentInvoice.Total.ToString.Split(CChar("."))
        Dim DecimalPart As String
        If strA.Length > 1 Then
            DecimalPart = "." + strA(1)
        Else
            DecimalPart = CStr(0)
        End If

        ' A cancelled or non-numeric entry makes the conversion fail and leaves temp at 0.
        On Error Resume Next
        ' Accepting the proposed ".75" converts to 0.75, and that value is assigned to the invoice
        ' Discount.
        Dim temp As System.Double = CType(InputBox("Enter Fix Amount.", "Apply Fix", DecimalPart), System.Double)
        ' Zero, a cancelled prompt or a failed conversion leaves the Discount unchanged; negative
        ' amounts are not rejected.
        If temp = 0 Then
            Exit Sub
        End If

        CurrentInvoice.Discount = temp
    End Sub

    ''' <summary>
    ''' Same as ApplyDiscount but for return lines; Err is not checked, so the &lt;= 0 test catches
    ''' failed input, and zero cannot be used to clear discounts.
    ''' </summary>
    Private Sub ApplyDiscount_Return_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyDiscount_Return.Execute
        On Error Resume Next
        Dim temp As System.Double = CType(InputBox("Enter Discount for products.", "Apply Discount", 5), System.Double)
        If temp <= 0 Then
            Exit Sub
        End If

        Dim CurrentInvoice As ProductReturn = View.CurrentObject

        For Each lines As ProductReturnLines In CurrentInvoice.ProductReturnLines
            lines.Discount = temp
        Next
    End Sub

    ''' <summary>
    ''' Sets the return's own Discount; the prompt has no default, so an untouched prompt converts
    ''' to nothing and exits.
    ''' </summary>
    Private Sub FixDiscount_Return_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles FixDiscount_Return.Execute
        On Error Resume Next
        Dim temp As System.Double = CType(InputBox("Enter Fix Amount.", "Apply Fix", ""), System.Double)
        If temp = 0 Then
            Exit Sub
        End If

        Dim CurrentInvoice As ProductReturn = View.CurrentObject

        CurrentInvoice.Discount = temp
    End Sub

    ''' <summary>
    ''' Booking counterpart of the return action, with the same &lt;= 0 rule.
    ''' </summary>
    Private Sub ApplyDiscount_Booking_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyDiscount_Booking.Execute
        On Error Resume Next
        Dim temp As System.Double = CType(InputBox("Enter Discount for products.", "Apply Discount", 5), System.Double)
        If temp <= 0 Then
            Exit Sub
        End If

        Dim CurrentInvoice As AdvanceBooking = View.CurrentObject

        For Each lines As AdvanceBookingLines In CurrentInvoice.AdvanceBookingLines
            lines.Discount = temp
        Next
    End Sub

    ''' <summary>
    ''' Booking counterpart of FixDiscount_Return; a nonzero value overwrites the booking Discount.
    ''' </summary>
    Private Sub FixDiscount_Booking_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles FixDiscount_Booking.Execute
        On Error Resume Next
        Dim temp As System.Double = CType(InputBox("Enter Fix Amount.", "Apply Fix", ""), System.Double)
        If temp = 0 Then
            Exit Sub
        End If

        Dim CurrentInvoice As AdvanceBooking = View.CurrentObject

        CurrentInvoice.Discount = temp
    End Sub

    ''' <summary>
    ''' Refreshes the invoice's balance fields from the customer's FinalBalance and derives the
    ''' deposit still needed.
    ''' </summary>
    Private Sub FixCustomerBalance_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles FixCustomerBalance.Execute
        Dim MyObjectSpace As IObjectSpace = View.ObjectSpace
        Dim CurrentInvoice As SellInvoice = View.CurrentObject

        If CurrentInvoice.Customer IsNot Nothing Then
            ' Customers whose MobileNumber is "0000" are skipped, and their invoice fields keep
            ' their old values.
            If CurrentInvoice.Customer.MobileNumber <> "0000" Then
                CurrentInvoice.CustomerPreviousBalance = CurrentInvoice.Customer.FinalBalance
                CurrentInvoice.CustomerAfterBalance = CurrentInvoice.CustomerPreviousBalance - CurrentInvoice.Total
                ' With FinalBalance 500 and Total 800, AfterBalance is -300 and Deposit is 300;
                ' with FinalBalance 1000, AfterBalance is 200 and x is -200, so Deposit is 0.
                Dim x As Double = CurrentInvoice.Total - CurrentInvoice.Customer.FinalBalance
                If x > 0 Then
                    CurrentInvoice.Deposit = x
                Else
                    CurrentInvoice.Deposit = 0
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds the invoice in a new object space, so every referenced Customer, TransportList and
    ''' Products object is fetched again in that space by a key field instead of being shared with
    ''' the booking's space.
    ''' </summary>
    Private Sub CreateInvoice_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles CreateInvoice.Execute
        Dim CurrentBooking As AdvanceBooking = e.SelectedObjects(0)
        Dim ObjectSpace As IObjectSpace = Application.CreateObjectSpace()

        Dim NewInvoice As SellInvoice = ObjectSpace.CreateObject(Of SellInvoice)()
        ' Unlike TransportMedia, the booking's Customer is read with no null check, so the booking
        ' must have one; if no match is found, FindObject leaves the invoice Customer empty.
        Dim NewCustomer As Customer = ObjectSpace.FindObject(Of Customer)(New BinaryOperator("MobileNumber", CurrentBooking.Customer.MobileNumber))
        NewInvoice.Customer = NewCustomer
        NewInvoice.TransportMemoID = CurrentBooking.TransportMemoID
        If CurrentBooking.TransportMedia IsNot Nothing Then
            NewInvoice.TransportMedia = ObjectSpace.FindObject(Of TransportList)(New BinaryOperator("TransportName", CurrentBooking.TransportMedia.TransportName))
        End If

        For Each lines As AdvanceBookingLines In CurrentBooking.AdvanceBookingLines
            Dim NewInvoiceLine As SellRecord = ObjectSpace.CreateObject(Of SellRecord)()
            ' Each line joins the invoice collection first and then receives the booking line's
            ' quantity, rate and discount; every booking line needs a Products value.
            NewInvoice.SellRecords.Add(NewInvoiceLine)

            NewInvoiceLine.Quantity = lines.Quantity
            NewInvoiceLine.Products = ObjectSpace.FindObject(Of Products)(New BinaryOperator("ProdID", lines.Products.ProdID))
            NewInvoiceLine.SellDate = Today
            NewInvoiceLine.SellRate = lines.Rate
            NewInvoiceLine.Discount = lines.Discount
        Next
        NewInvoice.Discount = CurrentBooking.Discount
        NewInvoice.MemoID = CurrentBooking.MemoID
        NewInvoice.SellDate = Today
        ' The booking's Due becomes the invoice Deposit.
        NewInvoice.Deposit = CurrentBooking.Due

        ' Nothing is committed here; the new invoice and its lines stay in the new object space,
        ' which is shown in a detail view in View mode.
        Dim dv As DetailView = Application.CreateDetailView(ObjectSpace, NewInvoice)
        dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.View
        Dim svp As ShowViewParameters = New ShowViewParameters()
        svp.CreatedView = dv
        Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
    End Sub

    Private Sub ApplyVat_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyVat.Execute
        On Error Resume Next
        ' Default VAT is 15; a zero entry is applied and clears the VAT on every line.
        Dim temp As System.Double = CType(InputBox("Enter VAT(%) for products.", "Apply VAT", 15), System.Double)
        ' A failed conversion leaves temp at 0, which would clear the VAT on every line.
        If temp < 0 OrElse Err.Number <> 0 Then
            Exit Sub
        End If

        Dim CurrentInvoice As SellInvoice = View.CurrentObject

        For Each lines As SellRecord In CurrentInvoice.SellRecords
            lines.VAT = temp
        Next
    End Sub

    ''' <summary>
    ''' The popup edits a new PettyCash in its own object space, with a subject built from the
    ''' invoice; MemoID "S-1" gives "Invoice Ref: S-1".
    ''' </summary>
    Private Sub AddExpense_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles AddExpense.CustomizePopupWindowParams

        Dim CurrentInvoice As SellInvoice = View.CurrentObject
        Dim os As DevExpress.ExpressApp.IObjectSpace = Application.CreateObjectSpace()
        Dim newExpense As PettyCash = os.CreateObject(Of PettyCash)()
        newExpense.Subject = "Invoice Ref: " + CurrentInvoice.MemoID
        Dim dv As DevExpress.ExpressApp.DetailView = Application.CreateDetailView(os, newExpense)
        e.View = dv
    End Sub
    ''' <summary>
    ''' Runs after the popup is accepted; the expense Amount replaces the invoice Notes instead of
    ''' adding to them, and the view is refreshed so the new text shows.
    ''' </summary>
    Private Sub AddExpense_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles AddExpense.Execute
        Dim newExpense As PettyCash = e.PopupWindowViewCurrentObject
        Dim CurrentInvoice As SellInvoice = View.CurrentObject
        CurrentInvoice.Notes = "Expense Added Total Value = " & newExpense.Amount
        View.Refresh()
    End Sub

End Class
