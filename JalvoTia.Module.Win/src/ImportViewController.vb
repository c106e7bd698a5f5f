' Imports Excel workbooks into the application's business objects through two actions on one XAF
' view controller. The choice action picks a branch by the Data value of the selected item:
' products from a file the user picks, warehouse stock lines, customers, or products from a
' workbook downloaded to the temp folder. The simple action creates stock adjustments. Each branch
' opens an .xlsx with ExcelDataReader, walks its rows in order, creates objects in a fresh object
' space, commits them in a single call after the last row and then shows a success message.
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win
Imports ExcelDataReader

Public Class ImportViewController
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent builds the designer-defined components, including the two actions whose
    ''' Execute events this class handles.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The three lifecycle overrides only call the base class, so the controller does its work only
    ''' when an action runs.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' Data is an Object, so the comparisons with 1 to 4 are late bound. A choice item with any
    ''' other value matches no branch, and nothing happens.
    ''' </summary>
    Private Sub ImportDataController_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles ImportDataController.Execute
        Dim CurrentData = e.SelectedChoiceActionItem.Data
        If CurrentData = 1 Then
            ' The stream is declared outside the Try so the Catch can close it if a later step
            ' throws.
            Dim stream As FileStream = Nothing
            Try
                ' A new object space holds everything this import creates. Nothing reaches the
                ' database until CommitChanges runs after the loop.
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim filename As String = ""
                Dim dialog As OpenFileDialog = New OpenFileDialog() With {
                    .Filter = "Excel Files(*.xlsx)|*.xlsx"
                }
                Dim result As DialogResult = dialog.ShowDialog()
                ' Cancelling leaves before the object space is used, so no objects are created.
                If result = DialogResult.Cancel Then
                    Exit Sub
                Else
                    filename = dialog.FileName
                    If filename = "" Then
                        Exit Sub
                    Else
                        stream = File.Open(filename, FileMode.Open, FileAccess.Read)
                        Dim excelReader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                        ' p is a first-row flag. The first Read consumes the header row and only
                        ' clears p. For example, a sheet with a header and three data rows creates
                        ' three products.
                        Dim p As Boolean = True
                        While excelReader.Read()
                            If p = True Then
                                p = False
                            Else
                                ' The product sheet's columns are fixed by position: 0 name, 1
                                ' product ID, 2 item type, 3 item status, 4 bar code, 5 sell rate,
                                ' 6 primary stock, 7 unit sign, 8 category, 9 purchase rate, 10
                                ' department, 11 sub-department, 12 brand, 13 MRP, 14
                                ' box-to-pieces, 15 box purchase rate and 16 box sell rate.
                                Dim mprod As Products = os.CreateObject(Of Products)()
                                mprod.Name = excelReader(0)
                                mprod.ProdID = excelReader(1)
                                mprod.ItemType = excelReader(2)
                                mprod.ItemStatus = excelReader(3)
                                mprod.BarCodeID = excelReader(4)
                                mprod.SellRate = excelReader(5)
                                mprod.PrimaryStock = excelReader(6)
                                ' Lookup-or-create: a unit whose sign is not yet known is created
                                ' with the name "Auto Created" and the sheet's sign. The lookups
                                ' (True) also see the objects that earlier rows of this sheet made.
                                Dim unitCriteria As New BinaryOperator("MeasurementUnitSign", excelReader(7))
                                Dim InitialMsrCode As MeasurementUnit = os.FindObject(Of MeasurementUnit)(unitCriteria, True)
                                If Not InitialMsrCode Is Nothing Then
                                    mprod.MeasurementUnit = InitialMsrCode
                                Else
                                    InitialMsrCode = os.CreateObject(Of MeasurementUnit)()
                                    InitialMsrCode.MeasurementUnitName = "Auto Created"
                                    InitialMsrCode.MeasurementUnitSign = excelReader(7)
                                    mprod.MeasurementUnit = InitialMsrCode
                                End If
                                ' updatemeasurecode is called only after MeasurementUnit is set on
                                ' the product, whether that unit was found or newly created.
                                mprod.updatemeasurecode()
                                mprod.Notes = excelReader(7)
                                ' A category whose CategoryName matches column 8 is reused.
                                ' Otherwise a category carrying only that name is created.
                                Dim categoryCriteria As New BinaryOperator("CategoryName", excelReader(8))
                                Dim Category As Category = os.FindObject(Of Category)(categoryCriteria, True)
                                If Not Category Is Nothing Then
                                    mprod.Category = Category
                                Else
                                    Category = os.CreateObject(Of Category)()
                                    Category.CategoryName = excelReader(8)
                                    mprod.Category = Category
                                End If
                                mprod.DefaultPurchaseRate = excelReader(9)
                                Dim departmentCriteria As New BinaryOperator("DepartmentName", excelReader(10))
                                Dim InitialDeptName As Department = os.FindObject(Of Department)(departmentCriteria, True)
                                If Not InitialDeptName Is Nothing Then
                                    mprod.Department = InitialDeptName
                                Else
                                    InitialDeptName = os.CreateObject(Of Department)()
                                    InitialDeptName.DepartmentName = excelReader(10)
                                    mprod.Department = InitialDeptName
                                End If
                                ' A matching sub-department is reused whatever its Department is.
                                ' Only a newly created one is linked to this row's department,
                                ' which is why the department lookup must come first.
                                Dim subDepartmentCriteria As New BinaryOperator("SubDepartmentName", excelReader(11))
                                Dim Subdept As SubDepartment = os.FindObject(Of SubDepartment)(subDepartmentCriteria, True)
                                If Not Subdept Is Nothing Then
                                    mprod.SubDepartment = Subdept
                                Else
                                    Subdept = os.CreateObject(Of SubDepartment)()
                                    Subdept.SubDepartmentName = excelReader(11)
                                    Subdept.Department = InitialDeptName
                                    mprod.SubDepartment = Subdept
                                End If
                                Dim brandCriteria As New BinaryOperator("BrandName", excelReader(12))
                                Dim Brand As Brand = os.FindObject(Of Brand)(brandCriteria, True)
                                If Not Brand Is Nothing Then
                                    mprod.Brand = Brand
                                Else
                                    Brand = os.CreateObject(Of Brand)()
                                    Brand.BrandName = excelReader(12)
                                    mprod.Brand = Brand
                                End If
                                mprod.MRP = excelReader(13)
                                mprod.BoxToPcs = excelReader(14)
                                mprod.DefaultBoxPurchaseRate = excelReader(15)
                                mprod.BoxSellRate = excelReader(16)
                                ' Save only marks the object for storage. Nothing is written until
                                ' CommitChanges.
                                mprod.Save()
                            End If
                        End While
                        ' All rows go to the database in one commit. If any row throws, the Catch
                        ' skips this call, so nothing from the file is stored.
                        os.CommitChanges()
                        Application.ShowViewStrategy.ShowMessage($"All products has been imported.", InformationType.Success, 4000, InformationPosition.Top)
                        excelReader.Close()
                    End If

                End If
            Catch ex As Exception
                ' The null-conditional close covers errors raised before File.Open ran, when
                ' stream is still Nothing.
                stream?.Close()
                MsgBox(ex.Message)
            End Try
        ElseIf CurrentData = 2 Then
            ' Here the file and reader are opened outside the Try. A failure to open the file
            ' therefore leaves the handler without reaching the Catch.
            Dim os As IObjectSpace = Application.CreateObjectSpace()
            Dim filename As String = ""
            Dim dialog As OpenFileDialog = New OpenFileDialog() With {
                .Filter = "Excel Files(*.xlsx)|*.xlsx"
            }
            Dim result As DialogResult = dialog.ShowDialog()
            If result = DialogResult.Cancel Then
                Exit Sub
            Else
                filename = dialog.FileName
                If filename = "" Then
                    Exit Sub
                Else
                    Dim stream As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read)
                    Dim excelReader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Try
                        ' No row is skipped, so the sheet is read as having no header row. The
                        ' columns are 0 product name, 1 warehouse name and 2 stock.
                        While excelReader.Read()

                            Dim productCriteria As New BinaryOperator("Name", excelReader(0))
                            ' Without the in-transaction flag, only products already stored in the
                            ' database can match. This means the products must be committed before
                            ' this import runs.
                            Dim products As Products = os.FindObject(Of Products)(productCriteria)
                            If Not products Is Nothing Then
                                Dim Whproduct As WarehouseProducts = os.CreateObject(Of WarehouseProducts)()
                                Whproduct.ProductName = products
                                ' If no warehouse has this StoreHouseName, FindObject returns
                                ' Nothing and the stock line is saved with no warehouse.
                                Whproduct.WareHouseName = os.FindObject(Of Warehouse)(New BinaryOperator("StoreHouseName", excelReader(1)))
                                Whproduct.PrimaryStock = excelReader(2)
                                Whproduct.Save()
                            Else
                                ' An unknown product shows one message box for that row, creates
                                ' nothing for it, and the loop moves on to the next row.
                                MsgBox(excelReader(0) & " product not found")
                            End If
                        End While
                        os.CommitChanges()
                        Application.ShowViewStrategy.ShowMessage($"All Warehouse Products has been imported.", InformationType.Success, 4000, InformationPosition.Top)
                        excelReader.Close()
                    Catch ex As Exception
                        ' On error the reader is closed and the commit is skipped, so no stock
                        ' lines from the file are stored.
                        excelReader.Close()
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
        ElseIf CurrentData = 3 Then


            Dim stream As FileStream = Nothing
            Try
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim filename As String = ""
                Dim dialog As OpenFileDialog = New OpenFileDialog() With {
                    .Filter = "Excel Files(*.xlsx)|*.xlsx"
                }
                Dim result As DialogResult = dialog.ShowDialog()
                If result = DialogResult.Cancel Then
                    Exit Sub
                Else
                    filename = dialog.FileName
                    If filename = "" Then
                        Exit Sub
                    Else
                        stream = File.Open(filename, FileMode.Open, FileAccess.Read)
                        Dim excelReader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                        ' The header row is skipped with the same first-row flag used in the
                        ' product import.
                        Dim p As Boolean = True
                        While excelReader.Read()
                            If p = True Then
                                p = False
                            Else
                                ' The customer columns are 0 mobile number, 1 buyer name and 2
                                ' custom field. Opening deposit and due are always set to zero.
                                Dim mcust As Customer = os.CreateObject(Of Customer)()
                                mcust.MobileNumber = excelReader(0)
                                mcust.BuyerName = excelReader(1)
                                mcust.CustomField1 = excelReader(2)
                                mcust.InitialDeposit = 0
                                mcust.InitialDue = 0
                                mcust.Save()
                            End If
                        End While
                        ' All customers are stored in one commit. An exception in any row skips
                        ' it, leaving the database unchanged.
                        os.CommitChanges()
                        Application.ShowViewStrategy.ShowMessage($"All Customers has been imported.", InformationType.Success, 4000, InformationPosition.Top)
                        excelReader.Close()
                    End If

                End If
            Catch ex As Exception
                stream?.Close()
                MsgBox(ex.Message)
            End Try

        ElseIf CurrentData = 4 Then
            Dim stream As FileStream = Nothing
            Try
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim filename As String = ""
                ' The download goes to a fixed file name in the user's temp folder, and the import
                ' then reads that file.
                Dim tempFolder = Path.GetTempPath()
                filename = Path.Combine(tempFolder, "demo-medicine-db.xlsx")
                Dim http As New Chilkat.Http

                Dim success As Boolean
                success = http.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")

                ' Download reports success as a Boolean. On failure, Chilkat's LastErrorText is
                ' shown and the import is skipped, so the object space stays empty.
                Dim iRet = http.Download("https://downloads.example/demo-medicine-db.xlsx", filename)
                If Not iRet Then
                    MsgBox(http.LastErrorText)
                Else
                    stream = File.Open(filename, FileMode.Open, FileAccess.Read)
                    Dim excelReader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Dim p As Boolean = True
                    ' The downloaded sheet uses the same seventeen-column layout as the product
                    ' import above, including its header row and its lookup-or-create rules.
                    While excelReader.Read()
                        If p = True Then
                            p = False
                        Else
                            Dim mprod As Products = os.CreateObject(Of Products)()
                            mprod.Name = excelReader(0)
                            mprod.ProdID = excelReader(1)
                            mprod.ItemType = excelReader(2)
                            mprod.ItemStatus = excelReader(3)
                            mprod.BarCodeID = excelReader(4)
                            mprod.SellRate = excelReader(5)
                            mprod.PrimaryStock = excelReader(6)
                            Dim unitCriteria As New BinaryOperator("MeasurementUnitSign", excelReader(7))
                            ' The in-transaction flag lets rows later in this sheet reuse units,
                            ' and likewise categories, departments, sub-departments and brands,
                            ' created by earlier rows before anything is committed.
                            Dim InitialMsrCode As MeasurementUnit = os.FindObject(Of MeasurementUnit)(unitCriteria, True)
                            If Not InitialMsrCode Is Nothing Then
                                mprod.MeasurementUnit = InitialMsrCode
                            Else
                                InitialMsrCode = os.CreateObject(Of MeasurementUnit)()
                                InitialMsrCode.MeasurementUnitName = "Auto Created"
                                InitialMsrCode.MeasurementUnitSign = excelReader(7)
                                mprod.MeasurementUnit = InitialMsrCode
                            End If
                            mprod.updatemeasurecode()
                            mprod.Notes = excelReader(7)
                            Dim categoryCriteria As New BinaryOperator("CategoryName", excelReader(8))
                            Dim Category As Category = os.FindObject(Of Category)(categoryCriteria, True)
                            If Not Category Is Nothing Then
                                mprod.Category = Category
                            Else
                                Category = os.CreateObject(Of Category)()
                                Category.CategoryName = excelReader(8)
                                mprod.Category = Category
                            End If
                            mprod.DefaultPurchaseRate = excelReader(9)
                            Dim departmentCriteria As New BinaryOperator("DepartmentName", excelReader(10))
                            Dim InitialDeptName As Department = os.FindObject(Of Department)(departmentCriteria, True)
                            If Not InitialDeptName Is Nothing Then
                                mprod.Department = InitialDeptName
                            Else
                                InitialDeptName = os.CreateObject(Of Department)()
                                InitialDeptName.DepartmentName = excelReader(10)
                                mprod.Department = InitialDeptName
                            End If
                            Dim subDepartmentCriteria As New BinaryOperator("SubDepartmentName", excelReader(11))
                            Dim Subdept As SubDepartment = os.FindObject(Of SubDepartment)(subDepartmentCriteria, True)
                            If Not Subdept Is Nothing Then
                                mprod.SubDepartment = Subdept
                            Else
                                Subdept = os.CreateObject(Of SubDepartment)()
                                Subdept.SubDepartmentName = excelReader(11)
                                Subdept.Department = InitialDeptName
                                mprod.SubDepartment = Subdept
                            End If
                            Dim brandCriteria As New BinaryOperator("BrandName", excelReader(12))
                            Dim Brand As Brand = os.FindObject(Of Brand)(brandCriteria, True)
                            If Not Brand Is Nothing Then
                                mprod.Brand = Brand
                            Else
                                Brand = os.CreateObject(Of Brand)()
                                Brand.BrandName = excelReader(12)
                                mprod.Brand = Brand
                            End If
                            mprod.MRP = excelReader(13)
                            mprod.BoxToPcs = excelReader(14)
                            mprod.DefaultBoxPurchaseRate = excelReader(15)
                            mprod.BoxSellRate = excelReader(16)
                            mprod.Save()
                        End If
                    End While
                    ' As in the other branches, one commit stores every row. An error in any row
                    ' goes to the Catch first, so nothing is stored.
                    os.CommitChanges()

                    Application.ShowViewStrategy.ShowMessage($"All products has been imported.", InformationType.Success, 4000, InformationPosition.Top)
                    excelReader.Close()
                End If

            Catch ex As Exception
                stream?.Close()
                MsgBox(ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' This handler has no Try. An error while opening or reading the file, or while committing,
    ''' leaves the handler as an exception.
    ''' </summary>
    Private Sub ImportStockAdjustment_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ImportStockAdjustment.Execute
        Dim os As IObjectSpace = Application.CreateObjectSpace()
        Dim filename As String = ""
        Dim dialog As OpenFileDialog = New OpenFileDialog() With {
            .Filter = "Excel Files(*.xlsx)|*.xlsx"
        }
        Dim result As DialogResult = dialog.ShowDialog()
        If result = DialogResult.Cancel Then
            Exit Sub
        Else
            filename = dialog.FileName
            If filename = "" Then
                Exit Sub
            Else
                Dim stream As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read)
                Dim excelReader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                ' The first row is a header and is skipped by the flag.
                Dim p As Boolean = True
                While excelReader.Read()
                    If p = True Then
                        p = False
                    Else
                        Dim madj As StockAdjustment = os.CreateObject(Of StockAdjustment)()
                        ' Every adjustment is dated with today's date, whatever the sheet
                        ' contains.
                        madj.AdjustmentDate = Today()
                        ' The bar code in column 1 is converted with CStr before the lookup, so a
                        ' numeric cell is compared as text. For example, a cell read as the number
                        ' 1234567 is matched against "1234567". If no product has that BarCodeID,
                        ' Product is left as Nothing.
                        Dim products As Products = os.FindObject(Of Products)(New BinaryOperator("BarCodeID", CStr(excelReader(1))))
                        madj.Product = products
                        ' Column 4 gives the counted box quantity and column 5 the counted piece
                        ' quantity. Columns 0, 2 and 3 are not read.
                        madj.FoundBoxQuantity = excelReader(4)
                        madj.FoundPcsQuantity = excelReader(5)
                        madj.Save()
                    End If
                End While
                ' All adjustments are committed together after the last row, and then the success
                ' message is shown.
                os.CommitChanges()
                Application.ShowViewStrategy.ShowMessage($"All adjustment has been applied.", InformationType.Success, 4000, InformationPosition.Top)
                excelReader.Close()
            End If

        End If
    End Sub
End Class
