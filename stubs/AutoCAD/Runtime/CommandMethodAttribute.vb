' Stand-in for AutoCAD's .NET API: marks a method as a command with the given name.
Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(ByVal globalName As String)
        End Sub
    End Class
End Namespace
