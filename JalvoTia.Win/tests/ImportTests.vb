Imports System.IO.Compression
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports JalvoTia.Module
Imports Xunit

''' <summary>
''' The imports of ImportViewController from a Products list, on .xlsx files that the
''' tests write, with a user answering the file dialog and the messages.
''' </summary>
Public Class ImportTests
    Implements IDisposable
    Private ReadOnly app As JalvoTiaWindowsFormsApplication = StartTests.StartApplication()

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each w In app.ShowViewStrategy.Windows.ToList()
            w.Close()
        Next
    End Sub

    ''' <summary>Writes the rows as the only sheet of a new .xlsx file (numbers as numbers, the rest as text).</summary>
    Private Shared Function Sheet(ParamArray rows As Object()()) As String
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Dim cell As Func(Of Object, String) = Function(v) If(TypeOf v Is String, $"<c t=""inlineStr""><is><t>{System.Security.SecurityElement.Escape(v)}</t></is></c>",
                                            $"<c><v>{Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)}</v></c>")
        Const ns = "xmlns=""http://schemas.openxmlformats.org/"
        Using zip As New ZipArchive(IO.File.Create(file), ZipArchiveMode.Create)
            For Each part In {("workbook.xml", $"<workbook {ns}spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""1"" sheetId=""1"" r:id=""s""/></sheets></workbook>"),
                              ("_rels/workbook.xml.rels", $"<Relationships {ns}package/2006/relationships""><Relationship Id=""s"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""sheet.xml""/></Relationships>"),
                              ("sheet.xml", $"<worksheet {ns}spreadsheetml/2006/main""><sheetData>{String.Concat(rows.Select(Function(r) "<row>" & String.Concat(r.Select(cell)) & "</row>"))}</sheetData></worksheet>")}
                Using w As New IO.StreamWriter(zip.CreateEntry("xl/" & part.Item1).Open())
                    w.Write(part.Item2)
                End Using
            Next
        End Using
        Return file
    End Function

    ''' <summary>A product sheet's row: sold at 2.5 in boxes of 10, department Medicine.</summary>
    Private Shared Function ProductRow(name As String, prodId As String, barcode As Object, unit As String, category As String, stock As Double) As Object()
        Return {name, prodId, 0, 0, barcode, 2.5, stock, unit, category, 2, "Medicine", category & " sub", "Beximco", 3, 10, 20, 25}
    End Function

    ''' <summary>Runs an item of Import Data View, or the stock adjustment, from a Products list; answers the file dialog (if given) and returns the messages.</summary>
    Private Function Import(item As String, ParamArray file As Object()) As List(Of String)
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateListView(app.CreateObjectSpace(), GetType(Products), True)), Nothing)
        Dim actions = app.ShowViewStrategy.LastWindow.Actions
        Return WinControllerTests.Answering(Sub() If item = "ImportStockAdjustment" Then CType(actions.First(Function(a) a.Id = item), SimpleAction).DoExecute() Else CType(actions.First(Function(a) a.Id = "ImportDataView"), SingleChoiceAction).DoExecute(item), file)
    End Function

    ''' <summary>How many units, categories, departments, subdepartments and brands fit each criteria, in that order.</summary>
    Private Function Counts(ParamArray criteria As String()) As Integer()
        Dim types = {GetType(MeasurementUnit), GetType(Category), GetType(Department), GetType(SubDepartment), GetType(Brand)}
        Return criteria.Select(Function(c, i) app.CreateObjectSpace().GetObjectsCount(types(i), CriteriaOperator.Parse(c))).ToArray()
    End Function

    Private Function Find(Of T)(member As String, value As Object) As T
        Return app.CreateObjectSpace().FindObject(Of T)(New BinaryOperator(member, value))
    End Function

    <Fact>
    Public Sub ImportProductMakesEachRowAProductWithItsUnitCategoryAndStock()
        ' A cancelled dialog, or a sheet with a bad cell (text as the sell rate), saves nothing.
        Assert.DoesNotContain(Import("ImportProduct"), Function(m) m.StartsWith("Message:"))
        Dim bad = ProductRow("Napa", "P1", 880101, "Piece", "Tablets", 100)
        bad(5) = "cheap"
        Assert.Single(Import("ImportProduct", Sheet({"header"}, bad)))
        Assert.Equal(0, app.CreateObjectSpace().GetObjectsCount(GetType(Products), Nothing))

        Assert.Equal({"Message: All products has been imported."}, Import("ImportProduct", Sheet({"header"}, ProductRow("Napa", "P1", 880101, "Piece", "Tablets", 100), ProductRow("Savlon", "P2", "880103", "btl", "Antiseptic", 12), ProductRow("Dettol", "P3", "880104", "btl", "Antiseptic", 5))))
        Dim napa = Find(Of Products)("ProdID", "P1")
        Assert.Equal(("Napa", "880101", "Pieces", "Tablets", 2.5D, 100.0), (napa.Name, napa.BarCodeID, napa.MeasurementUnit.MeasurementUnitName, napa.Category.CategoryName, napa.SellRate, napa.InStock))
        ' A new unit is made "Auto Created" with the sheet's sign, which is also the product's notes.
        Dim savlon = Find(Of Products)("ProdID", "P2")
        Assert.Equal(("Auto Created", "btl", "btl", "Antiseptic", 12.0), (savlon.MeasurementUnit.MeasurementUnitName, savlon.MeasurementUnit.MeasurementUnitSign, savlon.Notes, savlon.Category.CategoryName, savlon.InStock))
        Assert.Equal(("Antiseptic sub", "Medicine", "Beximco"), (savlon.SubDepartment.SubDepartmentName, savlon.SubDepartment.Department.DepartmentName, savlon.Brand.BrandName))
        ' Rows that name the same new unit, category, department, subdepartment or brand share one.
        Assert.Equal({1, 1, 1, 1, 1}, Counts("MeasurementUnitSign = 'btl'", "CategoryName = 'Antiseptic'", "DepartmentName = 'Medicine'", "SubDepartmentName = 'Antiseptic sub'", "BrandName = 'Beximco'"))
    End Sub

    <Fact>
    Public Sub WarehouseImportAddsKnownProductsAndNamesAnUnknownOne()
        Import("ImportProduct", Sheet({"header"}, ProductRow("Napa", "P1", 1, "Piece", "Tablets", 100)))
        ' No header row: every row is a product name, a warehouse and a stock.
        Assert.Equal({"Message: Syrup product not found", "Message: All Warehouse Products has been imported."}, Import("ImportWareHouseProducts", Sheet({"Napa", "MainWarehouse", 40}, {"Syrup", "MainWarehouse", 5})))
        Dim row = app.CreateObjectSpace().GetObjects(Of WarehouseProducts)().Single()
        Assert.Equal(("Napa", "MainWarehouse", 40.0), (row.ProductName.Name, row.WareHouseName.StoreHouseName, row.PrimaryStock))
    End Sub

    <Fact>
    Public Sub CustomerImportSkipsTheHeaderRow()
        Assert.Equal({"Message: All Customers has been imported."}, Import("ImportCustomer", Sheet({"Mobile", "Name", "Note"}, {"01711000001", "Rahim", "VIP"})))
        Dim customer = Find(Of Customer)("MobileNumber", "01711000001")
        Assert.Equal(("Rahim", "VIP"), (customer.BuyerName, customer.CustomField1))
        Assert.Null(Find(Of Customer)("MobileNumber", "Mobile"))
    End Sub

    <Fact>
    Public Sub WebImportShowsTheDownloadErrorOrImportsTheDownloadedList()
        Dim port = StartTests.FreePort()
        Environment.SetEnvironmentVariable("CHILKAT_HOST_MAP", $"downloads.example=http://127.0.0.1:{port}")
        ' Nothing listens: the download's own error text is shown and nothing imported.
        Dim failed As New Chilkat.Http()
        Assert.False(failed.Download("https://downloads.example/demo-medicine-db.xlsx", IO.Path.GetTempFileName()))
        Assert.Equal({"Message: " & failed.LastErrorText}, Import("ImportProductFromWeb"))
        Assert.Equal(0, app.CreateObjectSpace().GetObjectsCount(GetType(Products), Nothing))

        Dim body = IO.File.ReadAllBytes(Sheet({"header"}, ProductRow("Demo Ace", "D1", 990201, "Piece", "Tablets", 200), ProductRow("Demo Bee", "D2", 990202, "mg", "Tablets", 50)))
        Dim server As New Net.HttpListener()
        server.Prefixes.Add($"http://127.0.0.1:{port}/")
        server.Start()
        Dim served = server.GetContextAsync().ContinueWith(
            Function(t)
                t.Result.Response.OutputStream.Write(body, 0, body.Length)
                t.Result.Response.Close()
                Return t.Result.Request.Url.AbsolutePath
            End Function)
        Assert.Equal({"Message: All products has been imported."}, Import("ImportProductFromWeb"))
        server.Stop()
        Assert.Equal("/demo-medicine-db.xlsx", served.Result)
        Assert.Equal(200.0, Find(Of Products)("ProdID", "D1").InStock)
        Assert.Equal({1, 1, 1, 1, 1}, Counts("MeasurementUnitSign = 'mg'", "CategoryName = 'Tablets'", "DepartmentName = 'Medicine'", "SubDepartmentName = 'Tablets sub'", "BrandName = 'Beximco'"))
    End Sub

    <Fact>
    Public Sub StockCountsFindTheProductByBarcodeAndSetItsInStock()
        Import("ImportProduct", Sheet({"header"}, ProductRow("Napa", "P1", 880101, "Piece", "Tablets", 100)))
        ' Columns 1 (barcode, here a number), 4 (boxes of 10) and 5 (pieces) are read.
        Assert.Equal({"Message: All adjustment has been applied."}, Import("ImportStockAdjustment", Sheet({"header"}, {"Napa", 880101, "Piece", 100, 8, 5})))
        Assert.Equal(85.0, Find(Of Products)("ProdID", "P1").InStock)
    End Sub
End Class
