' Stand-in for AutoCAD's .NET API: run-time class information, taken from the .NET type.
Namespace Autodesk.AutoCAD.Runtime
    Public NotInheritable Class RXClass
        Private Shared ReadOnly classes As New Dictionary(Of Type, RXClass)
        Private ReadOnly type As Type

        Private Sub New(ByVal type As Type)
            Me.type = type
        End Sub

        ''' <summary>One instance per type.</summary>
        Public Shared Function GetClass(ByVal type As Type) As RXClass
            SyncLock classes
                If Not classes.ContainsKey(type) Then classes(type) = New RXClass(type)
                Return classes(type)
            End SyncLock
        End Function

        ''' <summary>"AcDb" and the class name, e.g. AcDbLine.</summary>
        Public ReadOnly Property Name As String
            Get
                Return "AcDb" & type.Name
            End Get
        End Property

        ''' <summary>The class name in capitals, e.g. VIEWPORT.</summary>
        Public ReadOnly Property DxfName As String
            Get
                Return type.Name.ToUpperInvariant()
            End Get
        End Property

        Public Function IsDerivedFrom(ByVal other As RXClass) As Boolean
            Return other IsNot Nothing AndAlso other.type.IsAssignableFrom(type)
        End Function
    End Class

    Public Class RXObject
        Public Shared Function GetClass(ByVal type As Type) As RXClass
            Return RXClass.GetClass(type)
        End Function
    End Class
End Namespace
