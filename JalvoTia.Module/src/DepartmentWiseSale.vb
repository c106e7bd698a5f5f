''' <summary>
''' Sales of the Food, Non Food and Perishable departments with their grand total, for the sell records whose
''' SellDate lies between the StartDate and EndDate parameters (both Today unless set).
''' </summary>
Partial Public Class DepartmentWiseSale
    ''' <summary>
    ''' InitializeComponent builds every band, calculated field and parameter, so it must run first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
