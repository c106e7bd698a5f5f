Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Updating
Imports System.Collections.Generic

''' <summary>
''' The Windows Forms module: through it the application finds the controllers and forms of this
''' assembly.
''' </summary>
Public NotInheritable Class JalvoTiaWindowsFormsModule
    Inherits ModuleBase

    Public Sub New()
        Me.RequiredModuleTypes.Add(GetType(JalvoTia.Module.JalvoTiaModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Win.SystemModule.SystemWindowsFormsModule))
    End Sub

    Public Overrides Function GetModuleUpdaters(ByVal objectSpace As IObjectSpace, ByVal versionFromDB As Version) As IEnumerable(Of ModuleUpdater)
        Return ModuleUpdater.EmptyModuleUpdaters
    End Function
End Class
