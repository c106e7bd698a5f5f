Imports DevExpress.ExpressApp

''' <summary>
''' Applies only to detail views of PurchaseMemo, because of the generic type arguments.
''' </summary>
Public Class UpdateProductAPR
    Inherits ObjectViewController(Of DevExpress.ExpressApp.DetailView, PurchaseMemo)

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    ''' <summary>
    ''' Subscribes to Committed each time the view is activated. The matching RemoveHandler in
    ''' OnDeactivated keeps handlers from piling up on the object space after the view closes.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        AddHandler Me.ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub

    Private Sub OnObjectSpaceCommitted(sender As Object, e As EventArgs)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        RemoveHandler Me.ObjectSpace.Committed, AddressOf OnObjectSpaceCommitted
    End Sub
End Class
