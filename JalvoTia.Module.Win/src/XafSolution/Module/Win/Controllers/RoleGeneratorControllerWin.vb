Imports System.IO
Imports System.Windows.Forms

Namespace XafSolution.Module.Win.Controllers
    Public Class RoleGeneratorControllerWin
        Inherits Global.JalvoTia.Module.XafSolution.Module.Controllers.RoleGeneratorController

        ''' <summary>
        ''' Overrides the base controller's save step so the user picks a path in a Windows save
        ''' dialog, and the generated updater code text is written there unchanged.
        ''' </summary>
        Protected Overrides Sub SaveFile(ByVal updaterCode As String)
            Dim sd As SaveFileDialog = New SaveFileDialog()
            ' The dialog lists only .vb files, labelled "vb".
            sd.Filter = "vb|*.vb"
            If sd.ShowDialog() = DialogResult.OK Then
                ' False overwrites an existing file instead of appending. Cancelling the dialog
                ' writes nothing.
                Using sw As StreamWriter = New StreamWriter(sd.FileName, False)
                    sw.Write(updaterCode)
                End Using
            End If
        End Sub
    End Class
End Namespace
