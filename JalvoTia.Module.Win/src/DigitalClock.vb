Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

Public Class DigitalClock
    Implements IComplexControl
    Dim objectSpace As IObjectSpace
    Dim oapplication As XafApplication

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' gets the current time and change the value in the digital gauge
        UpdateTime()

    End Sub

    ' "UpdateTime" will gets the current time from the computer system
    ' and shows in the digital gauge as changing the value 
    Public Sub UpdateTime()

        Dim now As String = DateTime.Now.ToLongTimeString()
        If (Me.GetStringLength(now) > Me.DigitalGauge1.DigitCount) Then
        End If
        Me.DigitalGauge1.Text = now

    End Sub

    ' gets the length of the given string
    ' ( colon symbol will be avoid by this way ) 
    Public Function GetStringLength(ByVal str As String) As Integer

        Dim count As Integer = 0
        Dim index As Integer = 0
        While index < str.Length
            If str.Chars(index) <> ":"c Then
                count += 1
            End If
            index += 1
        End While
        Return count

    End Function

    Private Sub HyperlinkLabelControl1_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl1.Click

    End Sub

    Private Sub HyperlinkLabelControl2_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl2.Click

        Process.Start("http://vendor.example/contact/")


    End Sub

    Private Sub HyperlinkLabelControl3_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl3.Click

        Process.Start("mailto:payment@vendor.example")

    End Sub

    Private Sub Setup(ByVal objectSpace1 As IObjectSpace, ByVal application1 As XafApplication) Implements IComplexControl.Setup
        objectSpace = objectSpace1
        oapplication = application1

    End Sub

    Private Sub Refresh() Implements IComplexControl.Refresh

    End Sub
End Class
