''' <summary>
''' Copies a persistent object's member values through the base cloner, passing over association
''' members.
''' </summary>
Public Class MyCloner
    Inherits DevExpress.Persistent.Base.Cloner

    Public Sub New()
    End Sub

    Public Overrides Sub CopyMemberValue(memberInfo As DevExpress.Xpo.Metadata.XPMemberInfo, sourceObject As DevExpress.Xpo.IXPSimpleObject, targetObject As DevExpress.Xpo.IXPSimpleObject)
        ' Association members are left as they are on the target, not copied.
        If Not memberInfo.IsAssociation Then
            MyBase.CopyMemberValue(memberInfo, sourceObject, targetObject)
            ' Each copied member's name goes to the debug output.
            Debug.Print(memberInfo.Name)
        End If
    End Sub
End Class
