''' <summary>
''' Handles a SimpleButton2 click by closing this window.
''' </summary>
Public Class FreeVersion

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub
End Class
