' Adds an uncaptioned action to the Tools category that packs one hard-coded PLU record into a
' string through the rtsdrv scale driver and shows the result as an on-screen message. Every field
' of the record is a fixed literal, so each run hands the driver the same input. A separate helper
' opens a scale connection through the same driver, taking an IP address and reporting success as
' a Boolean.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Public Class udefine
End Class
Public Class rongtasdk
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SimpleAction1 = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'SimpleAction1
        '
        Me.SimpleAction1.Caption = Nothing
        Me.SimpleAction1.Category = "Tools"
        Me.SimpleAction1.ConfirmationMessage = Nothing
        Me.SimpleAction1.Id = "b6fa9ddd-70a0-459a-a8e1-1688328ff169"
        Me.SimpleAction1.ToolTip = Nothing
        Me.Actions.Add(Me.SimpleAction1)

    End Sub

    Friend WithEvents SimpleAction1 As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' Connects with an empty user name and the system.cfg file resolved against the process's
    ''' current directory, not the executable's folder; any negative driver return counts as
    ''' failure, and zero or above counts as success.
    ''' </summary>
    Private Function ConnectScale(IPAddr As String) As Boolean
        Dim ret As Integer

        Dim user As String = ""
        Dim cfgsys As String = ".\system.cfg"
        ret = rtsdrv.rtscaleConnectEx(user, cfgsys, IPAddr)
        If ret < 0 Then

            Return False
        End If
        Return True
    End Function

    Public Shared Sub uploadPluDataCallback(ByVal sResult As String, ByVal iRecNO As Integer, ByVal ACount As Integer)

    End Sub

    Private Sub SimpleAction1_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SimpleAction1.Execute
        ' An upper bound of 0 gives a one-element array, which is the record list handed to the
        ' driver.
        Dim PLUArray(0) As PLU
        PLUArray(0).Name = "plunametest1"
        PLUArray(0).LFCode = 100001

        PLUArray(0).Code = "100001"
        PLUArray(0).BarCode = 40
        PLUArray(0).UnitPrice = 1000
        PLUArray(0).WeightUnit = 4

        PLUArray(0).Deptment = 2
        PLUArray(0).Tare = 2.5
        PLUArray(0).ShlefTime = 15
        PLUArray(0).PackageType = 5
        PLUArray(0).PackageWeight = 3.2F
        PLUArray(0).Tolerance = 3
        PLUArray(0).Message1 = 1
        PLUArray(0).Reserved = 2
        PLUArray(0).Reserved1 = 3
        PLUArray(0).Message2 = 4
        PLUArray(0).Reserved2 = 5
        PLUArray(0).MultiLabel = 6
        PLUArray(0).Rebate = 7
        PLUArray(0).Account = 8

        ' The builder starts with capacity 255 and already holds the text abcd before it is passed
        ' to the driver.
        Dim strBuilder As System.Text.StringBuilder = New System.Text.StringBuilder(255)

        strBuilder.Append("abcd")
        Try
            ' Only a zero return shows the builder text, as an error-style message at the top for
            ' 3000 ms; any other return shows nothing.
            If rtsdrv.rtscalePLUToStr(PLUArray, strBuilder) = 0 Then
                Application.ShowViewStrategy.ShowMessage(strBuilder.ToString, InformationType.Error, 3000, InformationPosition.Top)
            End If
        Catch ex As Exception
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try
    End Sub
End Class
