Imports System.Text
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl.PermissionPolicy

Namespace XafSolution.Module.Controllers
    ''' <summary>
    ''' "Generate Role" in the role list: writes, for each selected role, a function in the style of
    ''' Updater.vb that creates the role with its policy and its type, object, member and navigation
    ''' permissions when no role of that name exists. The platform part saves the code.
    ''' </summary>
    Public MustInherit Class RoleGeneratorController
        Inherits ViewController(Of ListView)

        ''' <summary>
        ''' The permission operations read from each type, object and member permission, in this
        ''' order; StateGroups keeps this order inside each joined group, so Read comes before Write
        ''' in a generated argument such as "Read;Write".
        ''' </summary>
        Private ReadOnly Operations As String() = {"Read", "Write", "Create", "Delete", "Navigate"}
        ''' <summary>
        ''' Types whose namespace is in this list are written by their short name in the generated
        ''' code, and TypeName gives every other type the Global. prefix and its full name, so the
        ''' generated function expects these three namespaces to be imported where it is placed.
        ''' </summary>
        Private ReadOnly ImportedNamespaces As String() = {"JalvoTia.Module", "DevExpress.Persistent.BaseImpl", "DevExpress.Persistent.BaseImpl.PermissionPolicy"}

        ''' <summary>
        ''' The controller works only in list views of PermissionPolicyRole and adds Generate Role
        ''' to the Tools category; the action needs at least one selected row, and its handler
        ''' passes the selection through GenerateCode to SaveFile, which each platform subclass
        ''' implements.
        ''' </summary>
        Public Sub New()
            TargetObjectType = GetType(PermissionPolicyRole)
            Dim generate As New SimpleAction(Me, "GenerateRole", PredefinedCategory.Tools)
            generate.Caption = "Generate Role"
            generate.SelectionDependencyType = SelectionDependencyType.RequireMultipleObjects
            AddHandler generate.Execute, Sub(s, e) SaveFile(GenerateCode(e.SelectedObjects.Cast(Of PermissionPolicyRole)()))
        End Sub

        ''' <summary>
        ''' Saves the generated updater code where the platform lets the user choose.
        ''' </summary>
        Protected MustOverride Sub SaveFile(updaterCode As String)

        ''' <summary>
        ''' Writes one Private Function per role, and each one looks the role up by its exact name
        ''' and builds it only when none is found, so running the generated updater again leaves an
        ''' existing role as it is. The permissions are read through this controller's ObjectSpace.
        ''' </summary>
        Public Function GenerateCode(roles As IEnumerable(Of PermissionPolicyRole)) As String
            Dim code As New StringBuilder()
            For Each role In roles
                Dim roleType = TypeName(role.GetType())
                ' The function name keeps only the letters and digits of the role name, so a role
                ' named "Sales Manager" gives CreateSalesManagerRole; the return type is the
                ' role's own runtime type, which may be a subclass of PermissionPolicyRole.
                code.AppendLine("    Private Function Create" & New String(role.Name.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray()) & "Role() As " & roleType)
                code.AppendLine("        Dim role = ObjectSpace.FindObject(Of " & roleType & ")(New BinaryOperator(""Name"", " & Quote(role.Name) & "))")
                code.AppendLine("        If role Is Nothing Then")
                code.AppendLine("            role = ObjectSpace.CreateObject(Of " & roleType & ")()")
                code.AppendLine("            role.Name = " & Quote(role.Name))
                If role.IsAdministrative Then code.AppendLine("            role.IsAdministrative = True")
                If role.CanEditModel Then code.AppendLine("            role.CanEditModel = True")
                ' The policy is written as its enumeration member name, for example
                ' SecurityPermissionPolicy.DenyAllByDefault.
                code.AppendLine("            role.PermissionPolicy = SecurityPermissionPolicy." & role.PermissionPolicy.ToString())
                ' Type permissions are found by their Role reference, while the object and member
                ' permissions below are found through each type permission, so they reuse its (Of
                ' T) target in the generated call.
                For Each tp In ObjectSpace.GetObjects(Of PermissionPolicyTypePermissionObject)(New BinaryOperator("Role", role))
                    Dim target = "(Of " & TypeName(tp.TargetType) & ")"
                    For Each line In StateGroups(tp)
                        code.AppendLine("            role.AddTypePermission" & target & "(" & line & ")")
                    Next
                    For Each op In ObjectSpace.GetObjects(Of PermissionPolicyObjectPermissionsObject)(New BinaryOperator("TypePermissionObject", tp))
                        ' Object permissions add their criterion between the operations and the
                        ' state, either quoted or as the bare Nothing when it has none.
                        For Each line In StateGroups(op, Quote(op.Criteria))
                            code.AppendLine("            role.AddObjectPermission" & target & "(" & line & ")")
                        Next
                    Next
                    For Each mp In ObjectSpace.GetObjects(Of PermissionPolicyMemberPermissionsObject)(New BinaryOperator("TypePermissionObject", tp))
                        ' Member permissions add the quoted member list and then the quoted
                        ' criterion, in that order.
                        For Each line In StateGroups(mp, Quote(mp.Members) & ", " & Quote(mp.Criteria))
                            code.AppendLine("            role.AddMemberPermission" & target & "(" & line & ")")
                        Next
                    Next
                Next
                For Each np In ObjectSpace.GetObjects(Of PermissionPolicyNavigationPermissionObject)(New BinaryOperator("Role", role))
                    ' A navigation item with no state set produces no line.
                    If np.NavigateState.HasValue Then code.AppendLine("            role.AddNavigationPermission(" & Quote(np.ItemPath) & ", SecurityPermissionState." & np.NavigateState.Value.ToString() & ")")
                Next
                code.AppendLine("        End If")
                code.AppendLine("        Return role")
                code.AppendLine("    End Function")
            Next
            Return code.ToString()
        End Function

        ''' <summary>
        ''' One argument list per state that the permission sets: the operations joined by ";", the
        ''' given middle arguments, and the state.
        ''' </summary>
        Private Function StateGroups(permission As PermissionPolicyStatesObject, Optional middle As String = Nothing) As IEnumerable(Of String)
            ' Operations with no state are dropped, and the rest are grouped by state, giving one
            ' argument list per distinct state. Example: Read and Write set to Allow, Delete set
            ' to Deny, and Create and Navigate unset give "Read;Write",
            ' SecurityPermissionState.Allow and then "Delete", SecurityPermissionState.Deny. The
            ' groups follow the order in which their first operation appears in Operations.
            Return Operations.Where(Function(o) permission.GetState(o).HasValue).GroupBy(Function(o) permission.GetState(o).Value).
                Select(Function(g) Quote(String.Join(";", g)) & If(middle Is Nothing, "", ", " & middle) & ", SecurityPermissionState." & g.Key.ToString())
        End Function

        ''' <summary>
        ''' Example: a type in JalvoTia.Module becomes its bare name, while System.Guid becomes
        ''' Global.System.Guid; a type with no namespace also gets the Global. form, because the
        ''' list holds no Nothing to match.
        ''' </summary>
        Private Function TypeName(type As Type) As String
            Return If(ImportedNamespaces.Contains(type.Namespace), type.Name, "Global." & type.FullName)
        End Function

        Private Shared Function Quote(text As String) As String
            ' Builds a Visual Basic string literal by doubling each quote, so say "x" becomes "say
            ' ""x""". Nothing becomes the bare keyword Nothing rather than a quoted text.
            Return If(text Is Nothing, "Nothing", """" & text.Replace("""", """""") & """")
        End Function
    End Class
End Namespace
