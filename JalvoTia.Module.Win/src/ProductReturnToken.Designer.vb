Partial Class ProductReturnToken
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    '''  Required method for Designer support - do not modify
    '''  the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CustomerCreditToken = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'CustomerCreditToken
        '
        Me.CustomerCreditToken.Caption = "Print Token"
        Me.CustomerCreditToken.ConfirmationMessage = Nothing
        Me.CustomerCreditToken.Id = "PrintToken"
        Me.CustomerCreditToken.ImageName = "Action_Printing_Print"
        Me.CustomerCreditToken.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.CustomerCreditToken.TargetObjectType = GetType(Customer)
        Me.CustomerCreditToken.TargetViewId = "Customer_ListView"
        Me.CustomerCreditToken.ToolTip = Nothing
        '
        'ProductReturnToken
        '
        Me.Actions.Add(Me.CustomerCreditToken)

    End Sub

    Friend WithEvents CustomerCreditToken As DevExpress.ExpressApp.Actions.SimpleAction
End Class
