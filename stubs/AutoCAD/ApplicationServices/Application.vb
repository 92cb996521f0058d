' Stand-in for AutoCAD's .NET API: the host application (documents, system variables, status bar).
Imports Autodesk.AutoCAD.Windows

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        ' The system variables the library reads or sets, with the host's usual start values; the
        ' type of the start value is the type a variable keeps.
        Private Shared ReadOnly variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ANGDIR", CShort(0)}, {"AUNITS", CShort(0)}, {"AUPREC", CShort(0)},
            {"CMDECHO", CShort(1)}, {"DUPLICATE_RECORD_CLONING", CShort(1)},
            {"REGENMODE", CShort(1)}}

        ''' <summary>The open drawings; DocumentManager.Add opens a blank one and makes it active.</summary>
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        ''' <summary>An unknown name throws, as it does in the host.</summary>
        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            If Not variables.ContainsKey(name) Then Throw New ArgumentException("Unknown system variable " & name, NameOf(name))
            Return variables(name)
        End Function

        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            Dim current As Object = GetSystemVariable(name)
            variables(name) = Convert.ChangeType(value, current.GetType(), Globalization.CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>There is no screen to redraw.</summary>
        Public Shared Sub UpdateScreen()
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    ''' <summary>The same host as Core.Application, with the status bar.</summary>
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared ReadOnly Property StatusBar As New StatusBar

        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Return Core.Application.GetSystemVariable(name)
        End Function

        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            Core.Application.SetSystemVariable(name, value)
        End Sub

        Public Shared Sub UpdateScreen()
            Core.Application.UpdateScreen()
        End Sub
    End Class
End Namespace
