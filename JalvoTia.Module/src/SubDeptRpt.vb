''' <summary>
''' Sales and purchases per sub-department from StartDate to EndDate. JalvoTiaModule's ObjectsGetting
''' handler builds the rows and reads the two dates as the first two operands of the data source's
''' GroupOperator criteria ("?StartDate And ?EndDate").
''' </summary>
Public Class SubDeptRpt
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
