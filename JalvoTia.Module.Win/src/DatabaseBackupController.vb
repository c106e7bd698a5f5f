' Gives the window two actions that gather the same ten backup arguments: the chosen folder, the
' database name, server, login and password from a SQL connection string, the license key, a flag
' and three fixed cloud values. The backup action takes its connection string from the first
' ProgramSettings record and launches BelmeLix.exe from the application folder with those
' arguments. The copy action takes the application's own connection string and puts the argument
' line on the clipboard instead. Both actions first require CheckLicense.Checklicense to return
' True, stop quietly when the folder dialog is cancelled, and show any exception as an error
' message.
Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

''' <summary>
''' Handles backup operations.
''' </summary>
Public Class DatabaseBackupController
    Inherits WindowController

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

#Region "Backup"
    Private Sub Action_BackupNow_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Action_BackupNow.Execute
        Try

            ' A failed check shows a message box and returns before any dialog opens or any object
            ' space is created.
            If Not CheckLicense.Checklicense() Then
                MsgBox("You must subscribe to database backup service. Contact 555-0100 for more details.")
                Return
            End If


            Dim objSpace As IObjectSpace = Application.CreateObjectSpace()
            ' FindObject with no criteria returns the first ProgramSettings object. If there is
            ' none, reading LocalServerString below throws, and the Catch shows that error.
            Dim sett As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(Nothing)
            Dim dlg As New FolderBrowserDialog()

            dlg.ShowNewFolderButton = True

            Dim result As DialogResult = dlg.ShowDialog()

            If result = DialogResult.Cancel Then

                Return
            End If

            Dim path As String = dlg.SelectedPath
            ' Every argument is quoted (Quoted) so paths and values with spaces, quotes or a
            ' trailing backslash (a drive root such as D:\) reach the utility as single arguments.
            Dim folder As String = Quoted(path)

            ' Keys that the connection string omits come back as empty text, so they still keep
            ' their position as a quoted empty argument.
            Dim connstring As New System.Data.SqlClient.SqlConnectionStringBuilder(sett.LocalServerString)
            Dim databasename As String = Quoted(connstring.InitialCatalog)
            Dim ip As String = Quoted(connstring.DataSource)
            Dim mylogin As String = Quoted(connstring.UserID)
            Dim mypw As String = Quoted(connstring.Password)
            Dim lic As String = My.Settings.lickey

            ' VB compares Nothing as equal to "", so a missing setting and an empty setting both
            ' become NoLicense.
            If lic = "" Then
                lic = "NoLicense"
            End If

            lic = Quoted(lic)
            Dim accessKey As String = """" + "YOUR_AWS_ACCESS_KEY_ID" + """"
            Dim secretKey As String = """" + "YOUR_AWS_SECRET_ACCESS_KEY" + """"
            Dim region As String = """" + "ap-southeast-1" + """"
            Dim backupfilePathExe As String = AppDomain.CurrentDomain.BaseDirectory() & "BelmeLix.exe"
            ' The arguments are positional and separated by single spaces. The seventh is the
            ' literal True here and False in the copy action. Process.Start does not wait, so the
            ' success message only means that the process was launched.
            Process.Start(backupfilePathExe, folder + " " + databasename + " " + ip + " " + mylogin + " " + mypw + " " + lic + " " + "True" + " " + accessKey + " " + secretKey + " " + region)
            Application.ShowViewStrategy.ShowMessage("Backup process started.", InformationType.Success, 3000, InformationPosition.Top)
        Catch ex As Exception
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try


    End Sub

    ''' <summary>
    ''' One command-line argument in double quotes. Backslashes before a quote or at the end are
    ''' doubled and a quote is escaped, so "D:\" does not swallow the closing quote.
    ''' </summary>
    Private Shared Function Quoted(ByVal value As String) As String
        ' Each run of backslashes before a quote is doubled and the quote is escaped. For example,
        ' a\"b becomes a\\\"b.
        Dim escaped As String = System.Text.RegularExpressions.Regex.Replace(value, "(\\*)""", "$1$1\""")
        ' A trailing backslash run is doubled. For example, D:\ becomes "D:\\", so it cannot
        ' escape the closing quote.
        Return """" + System.Text.RegularExpressions.Regex.Replace(escaped, "(\\+)$", "$1$1") + """"
    End Function
#End Region

#Region "Restore"

#End Region

#Region "CopyKeys"
    Private Sub CopyBackupArgumentsAction_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles CopyBackupArgumentsAction.Execute
        Try
            If Not CheckLicense.Checklicense() Then
                MsgBox("You must subscribe to database backup service. Contact 555-0100 for more details.")
                Return
            End If

            Dim objSpace As IObjectSpace = Application.CreateObjectSpace()
            Dim dlg As New FolderBrowserDialog()

            dlg.ShowNewFolderButton = True

            Dim result As DialogResult = dlg.ShowDialog()

            If result = DialogResult.Cancel Then

                Return
            End If

            Dim path As String = dlg.SelectedPath
            Dim folder As String = Quoted(path)

            ' Unlike the backup action, the server details here come from the application's
            ' connection string, not from ProgramSettings.
            Dim connstring As New System.Data.SqlClient.SqlConnectionStringBuilder(Application.ConnectionString)
            Dim databasename As String = Quoted(connstring.InitialCatalog)
            Dim ip As String = Quoted(connstring.DataSource)
            Dim mylogin As String = Quoted(connstring.UserID)
            Dim mypw As String = Quoted(connstring.Password)
            Dim lic As String = My.Settings.lickey

            If lic = "" Then
                lic = "NoLicense"
            End If

            lic = Quoted(lic)
            Dim accessKey As String = """" + "YOUR_AWS_ACCESS_KEY_ID" + """"
            Dim secretKey As String = """" + "YOUR_AWS_SECRET_ACCESS_KEY" + """"
            Dim region As String = """" + "ap-southeast-1" + """"
            ' This uses the same order and quoting as the backup launch, with False as the seventh
            ' argument and no executable path.
            Dim backupArguments As String = folder + " " + databasename + " " + ip + " " + mylogin + " " + mypw + " " + lic + " " + "False" + " " + accessKey + " " + secretKey + " " + region
            Clipboard.SetText(backupArguments)
            Application.ShowViewStrategy.ShowMessage("Backup arguments has been copied to clipboard.", InformationType.Success, 3000, InformationPosition.Top)
        Catch ex As Exception
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try
    End Sub
#End Region
End Class
