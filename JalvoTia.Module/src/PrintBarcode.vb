' Turns purchase memos or products into barcode labels, and gives a new product code to any
' product that needs one. Both actions read ProgramSettings to learn how many barcodes a template
' holds and which stored report to use. Each builds a BindingList of ProductLabel rows and commits
' the codes it wrote. It then loads that report and shows a preview with the labels as its data
' source. A counter starts at 1, rises before each new code and is passed to the code generators,
' so codes made in one run start from different base days.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model.DomainLogics
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports Microsoft.VisualBasic
Partial Public Class PrintBarcode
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
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub

    Private Sub BarcodePrint_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles BarcodePrint.Execute

        If Me.View.SelectedObjects.Count <= 0 Then
            MsgBox("No purchase memo selected. Select one or more purchase memo and try again.")
            Return
        End If

        Dim objSpace = Application.CreateObjectSpace()

        ' With a null criteria this takes the first ProgramSettings object found; both the
        ' template size and the report name come from it.
        Dim program = objSpace.FindObject(Of ProgramSettings)(Nothing)
        Dim limit = program.BarcodeCountInTemplate
        Dim br As List(Of BuyRecords) = New List(Of BuyRecords)
        Dim labelstoprint = New BindingList(Of ProductLabel)
        ' Buy records from every selected memo go into one list, so a single report covers them
        ' all.
        For Each item2 In Me.View.SelectedObjects

            Dim item = CType(item2, PurchaseMemo)
            br.AddRange(item.BuyRecords)

        Next
        Dim counter = 1

        For Each item In br

            ' The label count is quantity divided by template size, rounded up. Quantity 25 with
            ' limit 10 leaves remainder 5, so 25 \ 10 + 1 gives 3; quantity 20 divides evenly and
            ' gives 2.
            Dim totalcount As Integer = IIf(item.Quantity Mod limit > 0, item.Quantity \ limit + 1, item.Quantity / limit)
            For i = 1 To totalcount

                Dim barc = New ProductLabel
                barc.ProductName = item.Products.Name
                barc.SellRate = item.Products.SellRate
                ' A product with no code, or one with the [NB] prefix, gets a new code. The code
                ' is written back to the product, so later passes for the same product take the
                ' Else branch and reuse it.
                If item.Products.ProdID Is Nothing OrElse item.Products.ProdID = "" OrElse item.Products.ProdID.StartsWith("[NB]") Then
                    counter = counter + 1

                    Dim newID = generateproductid(item, counter)
                    barc.ProductID = newID
                    barc.BarCodeID = item.Products.BarCodeID
                    item.Products.ProdID = newID
                    item.Products.Save()
                Else

                    barc.ProductID = item.Products.ProdID
                    barc.BarCodeID = item.Products.BarCodeID

                End If
                labelstoprint.Add(barc)
            Next
        Next


        ' This commit stores the product codes assigned above before the report is shown.
        Me.View.ObjectSpace.CommitChanges()
        Dim os = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        ' The report is found by the display name kept in ProgramSettings.
        Dim rep = os.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", program.BarcodeReportDisplayName))
        Dim report = ReportDataProvider.ReportsStorage.LoadReport(rep)
        report.DataSource = labelstoprint
        report.ShowPreviewDialog()

    End Sub

    ''' <summary>
    ''' Builds the dealer ID, a dash, then day, month and year with no separators. For example, day
    ''' 5, month 3 gives "53" followed by the year. Each daystr counts from its own day after
    ''' 1 January 1970, so the codes differ.
    ''' </summary>
    Public Function generateproductid(br As BuyRecords, daystr As Integer) As String

        Dim s2 = br.PurchaseMemo.Dealer.DealerID + "-"

        s2 = s2 & br.PurchaseMemo.PurchaseDate.Day & br.PurchaseMemo.PurchaseDate.Month & br.PurchaseMemo.PurchaseDate.Year & "-"
        ' Each counter step moves the base date one day later, which takes 86,400,000 ms off the
        ' elapsed time. Adding daystr on the next line means two calls one step apart in the same
        ' millisecond give values 86,399,999 apart.
        Dim mytime As Long = DateTime.Now.Subtract(New DateTime(1970, 1, 1).AddDays(daystr - 1)).TotalMilliseconds
        mytime = mytime + daystr
        s2 = s2 & mytime
        Return s2

    End Function

    Private Sub PrintBarcodeByProducts_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles PrintBarcodeByProducts.Execute
        If Me.View.SelectedObjects.Count <= 0 Then
            MsgBox("No products selected. Select one or more products and try again.")
            Return
        End If

        ' Text that is not a number, or an empty reply, reads as 0 and is refused below.
        Dim quantity As Integer = Val(InputBox("Enter quantity to print.", DefaultResponse:=1))
        If quantity < 1 Then
            MsgBox("Quantity must be greater than 0")
            Return
        End If
        Dim objSpace = Application.CreateObjectSpace()

        Dim program = objSpace.FindObject(Of ProgramSettings)(Nothing)
        Dim limit = program.BarcodeCountInTemplate
        ' This is the same rounded-up count, but it is worked out once, so every selected product
        ' gets the same number of labels. Quantity 7 with limit 3 gives 7 \ 3 + 1 = 3.
        Dim totalcount As Integer = IIf(quantity Mod limit > 0, quantity \ limit + 1, quantity / limit)
        Dim labelstoprint = New BindingList(Of ProductLabel)
        Dim counter = 1
        For Each item2 In Me.View.SelectedObjects

            ' The product is loaded into objSpace so its new code is saved by
            ' objSpace.CommitChanges below.
            Dim item = CType(objSpace.GetObject(item2), Products)

            For i = 1 To totalcount

                Dim barc = New ProductLabel
                barc.ProductName = item.Name
                barc.SellRate = item.SellRate
                ' Only an empty or missing code triggers a new one here; unlike the memo path, an
                ' [NB] code is kept and printed.
                If item.ProdID Is Nothing OrElse item.ProdID = "" Then
                    counter = counter + 1

                    Dim newID = generateproductid2(counter)
                    barc.ProductID = newID
                    ' The barcode is the last seven characters of the new code, so it holds the
                    ' low digits of the millisecond number.
                    barc.BarCodeID = newID.Substring(newID.Length - 7)
                    item.ProdID = newID
                    item.Save()
                Else

                    barc.ProductID = item.ProdID

                    ' An existing code longer than seven characters is cut to its last seven for
                    ' the barcode; a shorter one such as "AB12" is used whole.
                    If item.ProdID.Length > 7 Then
                        barc.BarCodeID = barc.ProductID.Substring(barc.ProductID.Length - 7)
                    Else
                        barc.BarCodeID = barc.ProductID
                    End If


                End If
                labelstoprint.Add(barc)
            Next
        Next


        ' objSpace holds the products whose codes were set, so this commit saves them.
        objSpace.CommitChanges()
        Me.View.ObjectSpace.CommitChanges()
        Dim ops = Application.CreateObjectSpace()

        ' Settings are read again, from a new object space, to find the report name.
        Dim programsettings = ops.FindObject(Of ProgramSettings)(Nothing)
        Dim os = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        Dim rep = os.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", programsettings.BarcodeReportDisplayName))
        Dim report = ReportDataProvider.ReportsStorage.LoadReport(rep)
        report.DataSource = labelstoprint
        report.ShowPreviewDialog()


    End Sub

    ''' <summary>
    ''' Returns "ID-" plus the milliseconds since day daystr counted from 1 January 1970, plus
    ''' daystr.
    ''' </summary>
    Public Function generateproductid2(daystr As Integer) As String

        Dim s2 = "ID-"
        ' The elapsed-time arithmetic is the same as in generateproductid, but there is no dealer
        ' or date part.
        Dim mytime As Long = DateTime.Now.Subtract(New DateTime(1970, 1, 1).AddDays(daystr - 1)).TotalMilliseconds
        mytime = mytime + daystr
        s2 = s2 & mytime
        Return s2

    End Function
End Class
