''' <summary>
''' Booking slip of the booking whose Oid is the hidden Guid parameter "oid" (set by
''' WinPrintBookingViewController): memo, customer, date, booked lines and the booking totals.
''' </summary>
Public Class AdvanceBookingReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
