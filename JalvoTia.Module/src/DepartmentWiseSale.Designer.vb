<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Class DepartmentWiseSale
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose method to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DepartmentWiseSale))
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.label11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.line5 = New DevExpress.XtraReports.UI.XRLine()
        Me.line4 = New DevExpress.XtraReports.UI.XRLine()
        Me.line3 = New DevExpress.XtraReports.UI.XRLine()
        Me.line2 = New DevExpress.XtraReports.UI.XRLine()
        Me.line1 = New DevExpress.XtraReports.UI.XRLine()
        Me.label10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.collectionDataSource1 = New DevExpress.Persistent.Base.ReportsV2.CollectionDataSource()
        Me.FoodTotal = New DevExpress.XtraReports.UI.CalculatedField()
        Me.NonFoodTotal = New DevExpress.XtraReports.UI.CalculatedField()
        Me.PerishableTotal = New DevExpress.XtraReports.UI.CalculatedField()
        Me.AllTotal = New DevExpress.XtraReports.UI.CalculatedField()
        Me.StartDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.EndDate = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.collectionDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.XrLabel2, Me.XrPictureBox2})
        Me.TopMargin.HeightF = 138.5417!
        Me.TopMargin.Name = "TopMargin"
        '
        'XrLabel1
        '
        Me.XrLabel1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Microsoft Sans Serif", 28.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.ForeColor = System.Drawing.Color.Green
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(122.75!, 10.00001!)
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(458.6249!, 72.91669!)
        Me.XrLabel1.StylePriority.UseBorders = False
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseForeColor = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.Text = "RALLARIX"
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel2
        '
        Me.XrLabel2.BackColor = System.Drawing.Color.Transparent
        Me.XrLabel2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Verdana", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.ForeColor = System.Drawing.Color.DarkOliveGreen
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 82.9167!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(650.0!, 54.58329!)
        Me.XrLabel2.StylePriority.UseBackColor = False
        Me.XrLabel2.StylePriority.UseBorders = False
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseForeColor = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.Text = "For Contact: 555-0100" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sample Tech Park, Sampleto" & _
    "wn"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrPictureBox2
        '
        Me.XrPictureBox2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrPictureBox2.ImageSource = New DevExpress.XtraPrinting.Drawing.ImageSource("svg", resources.GetString("XrPictureBox2.ImageSource"))
        Me.XrPictureBox2.LocationFloat = New DevExpress.Utils.PointFloat(45.62492!, 10.00001!)
        Me.XrPictureBox2.Name = "XrPictureBox2"
        Me.XrPictureBox2.SizeF = New System.Drawing.SizeF(65.83334!, 58.79165!)
        Me.XrPictureBox2.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox2.StylePriority.UseBorders = False
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.HeightF = 2.083333!
        Me.Detail.Name = "Detail"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label11, Me.label12, Me.line5, Me.line4, Me.line3, Me.line2, Me.line1, Me.label10, Me.label8, Me.label7, Me.label9, Me.label6, Me.label5, Me.label4, Me.label3, Me.label2, Me.label1})
        Me.PageHeader.HeightF = 220.75!
        Me.PageHeader.Name = "PageHeader"
        '
        'label11
        '
        Me.label11.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label11.LocationFloat = New DevExpress.Utils.PointFloat(87.3333!, 197.4166!)
        Me.label11.Multiline = True
        Me.label11.Name = "label11"
        Me.label11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label11.SizeF = New System.Drawing.SizeF(193.75!, 23.33336!)
        Me.label11.StylePriority.UseFont = False
        Me.label11.StylePriority.UseTextAlignment = False
        Me.label11.Text = "Grand Total "
        Me.label11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label12
        '
        Me.label12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AllTotal]")})
        Me.label12.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label12.LocationFloat = New DevExpress.Utils.PointFloat(364.125!, 197.75!)
        Me.label12.Multiline = True
        Me.label12.Name = "label12"
        Me.label12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label12.SizeF = New System.Drawing.SizeF(145.8333!, 23.0!)
        Me.label12.StylePriority.UseFont = False
        Me.label12.StylePriority.UseTextAlignment = False
        Me.label12.Text = "label12"
        Me.label12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label12.TextFormatString = "{0:c2}"
        '
        'line5
        '
        Me.line5.LocationFloat = New DevExpress.Utils.PointFloat(73.45824!, 187.6667!)
        Me.line5.Name = "line5"
        Me.line5.SizeF = New System.Drawing.SizeF(503.6666!, 2.083344!)
        '
        'line4
        '
        Me.line4.LocationFloat = New DevExpress.Utils.PointFloat(72.75!, 85.41666!)
        Me.line4.Name = "line4"
        Me.line4.SizeF = New System.Drawing.SizeF(503.3748!, 10.49999!)
        '
        'line3
        '
        Me.line3.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.line3.LocationFloat = New DevExpress.Utils.PointFloat(577.1248!, 36.0!)
        Me.line3.Name = "line3"
        Me.line3.SizeF = New System.Drawing.SizeF(4.250122!, 153.75!)
        '
        'line2
        '
        Me.line2.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.line2.LocationFloat = New DevExpress.Utils.PointFloat(70.66666!, 35.08332!)
        Me.line2.Name = "line2"
        Me.line2.SizeF = New System.Drawing.SizeF(2.083336!, 154.6666!)
        '
        'line1
        '
        Me.line1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 32.99999!)
        Me.line1.Name = "line1"
        Me.line1.SizeF = New System.Drawing.SizeF(650.0!, 2.083332!)
        '
        'label10
        '
        Me.label10.Font = New DevExpress.Drawing.DXFont("Arial", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label10.LocationFloat = New DevExpress.Utils.PointFloat(21.91666!, 0.0!)
        Me.label10.Multiline = True
        Me.label10.Name = "label10"
        Me.label10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label10.SizeF = New System.Drawing.SizeF(240.4999!, 32.99999!)
        Me.label10.StylePriority.UseFont = False
        Me.label10.StylePriority.UseTextAlignment = False
        Me.label10.Text = "Record Date:"
        Me.label10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'label8
        '
        Me.label8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0:d} - {1:d}', ?StartDate, ?EndDate)")})
        Me.label8.Font = New DevExpress.Drawing.DXFont("Arial", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label8.LocationFloat = New DevExpress.Utils.PointFloat(262.4165!, 0.0!)
        Me.label8.Multiline = True
        Me.label8.Name = "label8"
        Me.label8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label8.SizeF = New System.Drawing.SizeF(377.5835!, 32.99999!)
        Me.label8.StylePriority.UseFont = False
        Me.label8.StylePriority.UseTextAlignment = False
        Me.label8.Text = "label8"
        Me.label8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'label7
        '
        Me.label7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PerishableTotal]")})
        Me.label7.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label7.LocationFloat = New DevExpress.Utils.PointFloat(364.125!, 163.75!)
        Me.label7.Multiline = True
        Me.label7.Name = "label7"
        Me.label7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label7.SizeF = New System.Drawing.SizeF(145.8333!, 23.0!)
        Me.label7.StylePriority.UseFont = False
        Me.label7.StylePriority.UseTextAlignment = False
        Me.label7.Text = "label7"
        Me.label7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label7.TextFormatString = "{0:c2}"
        '
        'label9
        '
        Me.label9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NonFoodTotal]")})
        Me.label9.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label9.LocationFloat = New DevExpress.Utils.PointFloat(364.125!, 140.75!)
        Me.label9.Multiline = True
        Me.label9.Name = "label9"
        Me.label9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label9.SizeF = New System.Drawing.SizeF(145.8333!, 23.0!)
        Me.label9.StylePriority.UseFont = False
        Me.label9.StylePriority.UseTextAlignment = False
        Me.label9.Text = "label9"
        Me.label9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label9.TextFormatString = "{0:c2}"
        '
        'label6
        '
        Me.label6.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label6.LocationFloat = New DevExpress.Utils.PointFloat(134.2083!, 163.75!)
        Me.label6.Multiline = True
        Me.label6.Name = "label6"
        Me.label6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label6.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.label6.StylePriority.UseFont = False
        Me.label6.StylePriority.UseTextAlignment = False
        Me.label6.Text = "Perishable"
        Me.label6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label5
        '
        Me.label5.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label5.LocationFloat = New DevExpress.Utils.PointFloat(134.2083!, 140.75!)
        Me.label5.Multiline = True
        Me.label5.Name = "label5"
        Me.label5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label5.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.label5.StylePriority.UseFont = False
        Me.label5.StylePriority.UseTextAlignment = False
        Me.label5.Text = "Non Food"
        Me.label5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label4
        '
        Me.label4.Font = New DevExpress.Drawing.DXFont("Arial", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label4.LocationFloat = New DevExpress.Utils.PointFloat(339.5833!, 56.25!)
        Me.label4.Multiline = True
        Me.label4.Name = "label4"
        Me.label4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label4.SizeF = New System.Drawing.SizeF(193.75!, 29.16666!)
        Me.label4.StylePriority.UseFont = False
        Me.label4.StylePriority.UseTextAlignment = False
        Me.label4.Text = "Total Amount"
        Me.label4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label3
        '
        Me.label3.Font = New DevExpress.Drawing.DXFont("Arial", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label3.LocationFloat = New DevExpress.Utils.PointFloat(96.70833!, 56.25!)
        Me.label3.Multiline = True
        Me.label3.Name = "label3"
        Me.label3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label3.SizeF = New System.Drawing.SizeF(184.375!, 29.16666!)
        Me.label3.StylePriority.UseFont = False
        Me.label3.StylePriority.UseTextAlignment = False
        Me.label3.Text = "Department"
        Me.label3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label2
        '
        Me.label2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FoodTotal]")})
        Me.label2.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label2.LocationFloat = New DevExpress.Utils.PointFloat(364.125!, 117.75!)
        Me.label2.Multiline = True
        Me.label2.Name = "label2"
        Me.label2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label2.SizeF = New System.Drawing.SizeF(145.8333!, 23.0!)
        Me.label2.StylePriority.UseFont = False
        Me.label2.StylePriority.UseTextAlignment = False
        Me.label2.Text = "label2"
        Me.label2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label2.TextFormatString = "{0:c2}"
        '
        'label1
        '
        Me.label1.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label1.LocationFloat = New DevExpress.Utils.PointFloat(134.2083!, 117.75!)
        Me.label1.Multiline = True
        Me.label1.Name = "label1"
        Me.label1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label1.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.label1.StylePriority.UseFont = False
        Me.label1.StylePriority.UseTextAlignment = False
        Me.label1.Text = "Food"
        Me.label1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'collectionDataSource1
        '
        Me.collectionDataSource1.Name = "collectionDataSource1"
        Me.collectionDataSource1.ObjectTypeName = "JalvoTia.Module.SellRecord"
        Me.collectionDataSource1.TopReturnedRecords = 0
        '
        'FoodTotal
        '
        Me.FoodTotal.Expression = "[][[Products].[Department].[DepartmentName]='Food' AND [SellDate] >= ?StartDate AND" & _
    " [SellDate] <= ?EndDate].SUM([Total])"
        Me.FoodTotal.Name = "FoodTotal"
        '
        'NonFoodTotal
        '
        Me.NonFoodTotal.Expression = "[][[Products].[Department].[DepartmentName]='Non Food' AND [SellDate] >= ?StartDat" & _
    "e AND [SellDate] <= ?EndDate].SUM([Total])" & Global.Microsoft.VisualBasic.ChrW(10)
        Me.NonFoodTotal.Name = "NonFoodTotal"
        '
        'PerishableTotal
        '
        Me.PerishableTotal.Expression = "[][[Products].[Department].[DepartmentName]='Perishable' AND [SellDate] >= ?StartD" & _
    "ate AND [SellDate] <= ?EndDate].SUM([Total])" & Global.Microsoft.VisualBasic.ChrW(10)
        Me.PerishableTotal.Name = "PerishableTotal"
        '
        'AllTotal
        '
        Me.AllTotal.Expression = "[FoodTotal]+[NonFoodTotal]+[PerishableTotal]"
        Me.AllTotal.Name = "AllTotal"
        '
        'StartDate
        '
        Me.StartDate.Description = "Select Start Date"
        Me.StartDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.Expressions.BasicExpressionBinding() {New DevExpress.XtraReports.Expressions.BasicExpressionBinding("Value", "Today()")})
        Me.StartDate.Name = "StartDate"
        Me.StartDate.Type = GetType(Date)
        Me.StartDate.ValueInfo = "2021-12-22"
        '
        'EndDate
        '
        Me.EndDate.Description = "Select End Date"
        Me.EndDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.Expressions.BasicExpressionBinding() {New DevExpress.XtraReports.Expressions.BasicExpressionBinding("Value", "Today()")})
        Me.EndDate.Name = "EndDate"
        Me.EndDate.Type = GetType(Date)
        Me.EndDate.ValueInfo = "2021-12-22"
        '
        'DepartmentWiseSale
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.PageHeader})
        Me.CalculatedFields.AddRange(New DevExpress.XtraReports.UI.CalculatedField() {Me.FoodTotal, Me.NonFoodTotal, Me.PerishableTotal, Me.AllTotal})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.collectionDataSource1})
        Me.DataSource = Me.collectionDataSource1
        Me.DisplayName = "Department Wise Sales"
        Me.Extensions.Add("DataSerializationExtension", "XtraReport")
        Me.Extensions.Add("DataEditorExtension", "XtraReport")
        Me.Extensions.Add("ParameterEditorExtension", "XtraReport")
        Me.FilterString = "[SellDate] >= ?StartDate And [SellDate] <= ?EndDate"
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(100.0!, 100.0!, 139.0!, 100.0!)
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.StartDate, Me.EndDate})
        Me.Version = "21.1"
        CType(Me.collectionDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPictureBox2 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents label11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents line5 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents line4 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents line3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents line2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents line1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents label10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents collectionDataSource1 As DevExpress.Persistent.Base.ReportsV2.CollectionDataSource
    Friend WithEvents FoodTotal As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents NonFoodTotal As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents PerishableTotal As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents AllTotal As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents StartDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents EndDate As DevExpress.XtraReports.Parameters.Parameter
End Class
