' Stand-in for AutoCAD's .NET API: jigs, which Editor.Drag runs against the editor's answers.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum SamplerStatus
        OK
        NoChange
        Cancel
    End Enum

    Public MustInherit Class Jig
        ''' <summary>One pick: sample the input and follow it.</summary>
        Friend MustOverride Function Sample(ByVal prompts As JigPrompts) As SamplerStatus
    End Class

    Public MustInherit Class EntityJig
        Inherits Jig

        Protected Sub New(ByVal entity As Entity)
            Me.Entity = entity
        End Sub

        Protected ReadOnly Property Entity As Entity

        Protected MustOverride Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus

        Protected MustOverride Function Update() As Boolean

        Friend Overrides Function Sample(ByVal prompts As JigPrompts) As SamplerStatus
            Dim status As SamplerStatus = Sampler(prompts)
            ' Update runs after NoChange as well as OK here, while AutoCAD calls Update only when
            ' Sampler returns OK.
            If status <> SamplerStatus.Cancel Then Update()
            Return status
        End Function
    End Class

    Public NotInheritable Class JigPrompts
        Private ReadOnly editor As Editor

        Friend Sub New(ByVal editor As Editor)
            Me.editor = editor
        End Sub

        ''' <summary>The next answer of the editor's queue, in radians.</summary>
        Public Function AcquireAngle(ByVal options As JigPromptAngleOptions) As PromptDoubleResult
            Return editor.NextNumber(options.Message)
        End Function
    End Class

    Public Class JigPromptAngleOptions
        Inherits PromptOptions

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
    End Class
End Namespace
