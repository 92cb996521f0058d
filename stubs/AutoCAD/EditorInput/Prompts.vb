' Stand-in for AutoCAD's .NET API: prompt options and prompt results.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.EditorInput
    ''' <summary>
    ''' Only three statuses exist here, while AutoCAD's PromptStatus also has None, Keyword and
    ''' other members.
    ''' </summary>
    Public Enum PromptStatus
        OK
        Cancel
        [Error]
    End Enum

    Public Class PromptOptions
        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub

        Public Property Message As String
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions

        Private ReadOnly allowedClasses As New List(Of KeyValuePair(Of RXClass, Boolean))

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' AllowNone is only stored here. In AutoCAD it lets Enter end the prompt with status None.
        ''' </summary>
        Public Property AllowNone As Boolean
        Friend Property RejectMessage As String

        Public Sub SetRejectMessage(ByVal message As String)
            RejectMessage = message
        End Sub

        ''' <summary>exactMatch False also allows classes derived from type.</summary>
        Public Sub AddAllowedClass(ByVal type As Type, ByVal exactMatch As Boolean)
            ' AutoCAD throws when AddAllowedClass comes before SetRejectMessage, but this stub
            ' accepts either order.
            allowedClasses.Add(New KeyValuePair(Of RXClass, Boolean)(RXClass.GetClass(type), exactMatch))
        End Sub

        ''' <summary>Any class when none was added.</summary>
        Friend Function Allows(ByVal objectClass As RXClass) As Boolean
            Return allowedClasses.Count = 0 OrElse (objectClass IsNot Nothing AndAlso allowedClasses.Any(
                Function(allowed) objectClass Is allowed.Key OrElse (Not allowed.Value AndAlso objectClass.IsDerivedFrom(allowed.Key))))
        End Function
    End Class

    Public Class PromptResult
        Friend Sub New(ByVal status As PromptStatus)
            Me.Status = status
        End Sub

        Public ReadOnly Property Status As PromptStatus
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult

        Friend Sub New(ByVal status As PromptStatus, ByVal objectId As ObjectId, ByVal pickedPoint As Point3d)
            MyBase.New(status)
            Me.ObjectId = objectId
            Me.PickedPoint = pickedPoint
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
        ''' <summary>In UCS coordinates.</summary>
        Public ReadOnly Property PickedPoint As Point3d
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Friend Sub New(ByVal status As PromptStatus, ByVal value As Point3d)
            MyBase.New(status)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Point3d
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult

        Friend Sub New(ByVal status As PromptStatus, ByVal value As Double)
            MyBase.New(status)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Double
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult

        Friend Sub New(ByVal status As PromptStatus, ByVal value As SelectionSet)
            MyBase.New(status)
            Me.Value = value
        End Sub

        ''' <summary>Nothing unless Status is OK.</summary>
        Public ReadOnly Property Value As SelectionSet
    End Class
End Namespace
