Partial Class ReturnSelected
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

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
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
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
        Me.ReturnSelectedItem = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'ReturnSelectedItem
        '
        Me.ReturnSelectedItem.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ReturnSelectedItem.Caption = "Return Selected Item"
        Me.ReturnSelectedItem.ConfirmationMessage = "Are you sure to return selected item(s) to dealer?"
        Me.ReturnSelectedItem.Id = "ReturnSelectedItem"
        Me.ReturnSelectedItem.TargetObjectType = GetType(BuyRecords)
        Me.ReturnSelectedItem.TargetViewId = "PurchaseMemo_BuyRecords_ListView"
        Me.ReturnSelectedItem.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ReturnSelectedItem.ToolTip = Nothing
        Me.ReturnSelectedItem.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ReturnSelected
        '
        Me.Actions.Add(Me.ReturnSelectedItem)

    End Sub

    Friend WithEvents ReturnSelectedItem As DevExpress.ExpressApp.Actions.SimpleAction
End Class
