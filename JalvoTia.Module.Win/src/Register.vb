Imports DevExpress.XtraEditors.Mask
Imports System.Management
''' <summary>
''' A licence registration form: on load it asks CheckLicense.Checklicense whether a licence exists,
''' then shows either the stored key with an unregister button, or a key entry box with a register
''' button. To register, a key equal to one fixed value is accepted at once. Any other key must be
''' 20 characters and pass CheckLicense.returnlicensekey against a hardware key from getcomputerkey.
''' On success My.Settings stores the encrypted full-version flag, the key and the computer key, and
''' the form closes. getcomputerkey joins WMI readings of the processor, BIOS, baseboard and a
''' network adapter's MAC address.
''' </summary>
Public Class Register

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        Me.Close()
    End Sub

    Private Sub HyperlinkLabelControl1_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl1.Click

    End Sub

    Private Sub Register_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When licensed, the entry controls are hidden and the third button becomes Close.
        ' Otherwise they are shown and the unregister button and key display are hidden.
        If CheckLicense.Checklicense() Then
            Label1.Visible = False
            LabelControl2.Text = "Thank you. You are using Full Version."

            LabelControl4.Visible = True
            LabelControl4.Text = "Your License Key:" + My.Settings.lickey + "<br>Unregister this key to use it in a different system."


            LabelControl3.Visible = False
            TextEdit1.Visible = False
            SimpleButton3.Text = "Close"
            SimpleButton2.Visible = False
            HyperlinkLabelControl1.Visible = False
            SimpleButton1.Visible = True
        Else
            TextEdit1.Visible = True
            Label1.Visible = True
            SimpleButton2.Visible = True
            SimpleButton1.Visible = False
            LabelControl4.Visible = False
        End If
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Process.Start("https://license-portal.example/unregister")

    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        ' The fixed key skips the length check and the hardware binding, and mainllkey gets a
        ' constant instead of a computer key.
        If TextEdit1.Text = "YOUR_MASTER_LICENSE_KEY" Then
            My.Settings.FullVersion = EncryptionClass.Encrypt("True", "YOUR_SETTINGS_ENCRYPTION_KEY")
            My.Settings.lickey = TextEdit1.Text
            My.Settings.mainllkey = "SpecialLicense"
            My.Settings.Save()

            DevExpress.XtraEditors.XtraMessageBox.Show("Successfully converted into the full version.", "Confirmation", MessageBoxButtons.OK)
            DevExpress.XtraEditors.XtraMessageBox.Show("Your license key is now bound to this system. You can unregister from this system to use the license key to a different system.", "Confirmation", MessageBoxButtons.OK)
            Me.Close()
        Else
            ' The 20-character rule matches the length of the input mask's placeholder.
            If Not TextEdit1.Text.Length = 20 Then
                MsgBox("The license key you entered is invalid. Please check again.")
            Else
                LabelControl3.Visible = True
                ' Both keys are saved before validation, and returnlicensekey is given the same
                ' stored computer key.
                My.Settings.mainllkey = getcomputerkey()
                My.Settings.lickey = TextEdit1.Text
                My.Settings.Save()
                If CheckLicense.returnlicensekey(TextEdit1.Text, My.Settings.mainllkey) = True Then
                    My.Settings.FullVersion = EncryptionClass.Encrypt("True", "YOUR_SETTINGS_ENCRYPTION_KEY")
                    My.Settings.Save()
                    DevExpress.XtraEditors.XtraMessageBox.Show("Successfully converted into the full version.", "Confirmation", MessageBoxButtons.OK)
                    DevExpress.XtraEditors.XtraMessageBox.Show("Your license key is now bound to this system. You can unregister from this system to use the license key to a different system.", "Confirmation", MessageBoxButtons.OK)
                    Me.Close()
                Else
                    MsgBox("The license key you entered is invalid. Please check again.")
                End If
            End If
        End If

    End Sub
    Public Function getcomputerkey() As String
        Dim cpuinfo = String.Empty
        Dim biosinfo = String.Empty
        Dim baseboardinfo = String.Empty
        Dim cpuinfog As String
        Dim oMYNEWCPU As ManagementObject = New ManagementObject()
        Dim oMOS As ManagementObjectSearcher = New ManagementObjectSearcher("Select *from Win32_Processor")
        Dim oMOC As ManagementObjectCollection = oMOS.Get()
        ' Only the first processor's ProcessorId is kept. With no instances, cpuinfo stays empty.
        For Each oMyNew As ManagementObject In oMOC
            oMYNEWCPU = oMyNew
            If cpuinfo = String.Empty Then
                cpuinfo = oMYNEWCPU.Properties("ProcessorId").Value.ToString()
            End If
        Next

        oMOS = New ManagementObjectSearcher("Select *from Win32_BIOS")
        oMOC = oMOS.Get()
        For Each oMyNew As ManagementObject In oMOC
            oMYNEWCPU = oMyNew
            ' The BIOS adds only the literal text "bios", and only when WMI returns at least one
            ' instance. None of its properties are read.
            If biosinfo = String.Empty Then
                biosinfo = "bios"
            End If
        Next

        oMOS = New ManagementObjectSearcher("Select *from Win32_BaseBoard")
        oMOC = oMOS.Get()
        For Each oMyNew As ManagementObject In oMOC
            oMYNEWCPU = oMyNew
            If baseboardinfo = String.Empty Then
                baseboardinfo = oMYNEWCPU.Properties("Product").Value.ToString()
            End If
        Next

        ' Example: ProcessorId "ABC", baseboard "XYZ" and MAC "00:11:22:33:44:55" give
        ' "ABCbiosXYZ001122334455" once colons are removed.
        cpuinfog = cpuinfo + biosinfo + baseboardinfo + getMacAddress()
        cpuinfog = cpuinfog.Replace(":", "")
        Return cpuinfog
    End Function
    Public Function getMacAddress() As String
        Dim macAddresses = String.Empty
        Dim imp As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim objMOC As ManagementObjectCollection = imp.GetInstances()
        For Each objMO As ManagementObject In objMOC
            ' Keeps the MAC of the first adapter whose IPEnabled is true. If none is enabled, the
            ' result is empty.
            If macAddresses = String.Empty And CBool(objMO.Properties("IPEnabled").Value) Then macAddresses = objMO.Properties("MacAddress").Value.ToString()
        Next
        Return macAddresses
    End Function
    Private Sub MoveCursor(ByVal editor As DevExpress.XtraEditors.TextEdit)
        ' When the editor holds only the empty mask placeholder, the caret moves to the start so
        ' typing fills the first slot.
        If editor.Text = "____-____-____-_____" Then
            editor.SelectionStart = 0
            editor.SelectionLength = 0
        End If
    End Sub

    Private Sub TextEdit1_MouseUp(sender As Object, e As MouseEventArgs) Handles TextEdit1.MouseUp
        MoveCursor(TryCast(sender, DevExpress.XtraEditors.TextEdit))
    End Sub
End Class
