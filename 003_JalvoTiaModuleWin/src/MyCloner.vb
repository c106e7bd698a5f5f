Public Class MyCloner
    Inherits DevExpress.Persistent.Base.Cloner

    Public Sub New()
    End Sub

    Public Overrides Sub CopyMemberValue(memberInfo As DevExpress.Xpo.Metadata.XPMemberInfo, sourceObject As DevExpress.Xpo.IXPSimpleObject, targetObject As DevExpress.Xpo.IXPSimpleObject)
        ' Association members are skipped, so the target gets no copied references or
        ' collections.
        If Not memberInfo.IsAssociation Then
            MyBase.CopyMemberValue(memberInfo, sourceObject, targetObject)
            ' A modal box opens for each copied member, so the clone waits on the user.
            MsgBox(memberInfo.Name)
        End If
    End Sub
End Class
