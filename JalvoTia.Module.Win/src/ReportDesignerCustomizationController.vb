Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.ExpressApp.ReportsV2.Win
Imports DevExpress.Persistent.BaseImpl
Imports JalvoTia.Module.XafSolution.Module.BusinessObjects

''' <summary>
''' Active only in list views of ReportDataV2, so other views open the designer without custom
''' SQL.
''' </summary>
Public Class ReportDesignerCustomizationController
    Inherits ObjectViewController(Of ListView, ReportDataV2)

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
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Every AddHandler here is paired with the RemoveHandler in OnDeactivated. Without it,
        ' repeated activation would attach the handler again and run it more than once.
        AddHandler Frame.GetController(Of WinReportServiceController)().DesignFormCreated, AddressOf ReportDesignerCustomizationController_DesignFormCreated
    End Sub

    Private Sub ReportDesignerCustomizationController_DesignFormCreated(sender As Object, e As DevExpress.ExpressApp.ReportsV2.Win.DesignFormEventArgs)
        ' Lets users write their own SQL queries in the data source wizard of each designer
        ' form opened from this view.
        e.DesignForm.DesignMdiController.SqlWizardSettings.EnableCustomSql = True
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Uses the same controller lookup and delegate as OnActivated so the exact handler
        ' added there is detached.
        RemoveHandler Frame.GetController(Of WinReportServiceController)().DesignFormCreated, AddressOf ReportDesignerCustomizationController_DesignFormCreated
    End Sub
End Class
