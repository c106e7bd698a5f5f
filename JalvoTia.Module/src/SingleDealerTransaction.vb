''' <summary>
''' Per dealer: name and mobile, then the dealer's purchase memos (date, memo, total, paid) with
''' total and paid summed.
''' </summary>
Public Class SingleDealerTransaction
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
