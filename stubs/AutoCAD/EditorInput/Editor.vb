' Stand-in for AutoCAD's .NET API: the command line of one drawing. Prompts take their answers from
' the Answers queue that a caller fills (an empty queue answers Cancel); prompts and messages are
' written to Messages.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput
    Public NotInheritable Class Editor
        Private ReadOnly document As Document
        Private ReadOnly view As New ViewTableRecord With {.CenterPoint = New Point2d(0, 0), .Width = 10, .Height = 10}

        Friend Sub New(ByVal document As Document)
            Me.document = document
        End Sub

        ''' <summary>
        ''' The user's next answers, oldest first. A PromptStatus answers with that status; otherwise
        ''' GetPoint takes a Point3d (UCS), GetDistance and JigPrompts.AcquireAngle a number (angles
        ''' in radians), GetEntity an ObjectId (picked at the UCS origin) or a (ObjectId, Point3d)
        ''' tuple with the picked point in UCS.
        ''' </summary>
        Public ReadOnly Property Answers As New Queue(Of Object)

        ''' <summary>What the command line showed: every prompt and message, oldest first.</summary>
        Public ReadOnly Property Messages As New List(Of String)

        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        Public Sub WriteMessage(ByVal message As String)
            Messages.Add(message)
        End Sub

        ''' <summary>There is no screen to redraw.</summary>
        Public Sub UpdateScreen()
        End Sub

        ''' <summary>Takes the next answer for a prompt: Cancel when none is left.</summary>
        Friend Function NextAnswer(ByVal prompt As String, ByRef answer As Object) As PromptStatus
            Messages.Add(prompt)
            If Answers.Count = 0 Then Return PromptStatus.Cancel
            answer = Answers.Dequeue()
            If TypeOf answer Is PromptStatus Then Return DirectCast(answer, PromptStatus)
            Return PromptStatus.OK
        End Function

        Friend Function NextNumber(ByVal prompt As String) As PromptDoubleResult
            Dim answer As Object = Nothing
            Dim status As PromptStatus = NextAnswer(prompt, answer)
            If status <> PromptStatus.OK Then Return New PromptDoubleResult(status, 0)
            Return New PromptDoubleResult(status, Convert.ToDouble(answer, Globalization.CultureInfo.InvariantCulture))
        End Function

        ''' <summary>A pick of a class the options do not allow shows the reject message and asks again.</summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim answer As Object = Nothing
                Dim status As PromptStatus = NextAnswer(options.Message, answer)
                If status <> PromptStatus.OK Then Return New PromptEntityResult(status, ObjectId.Null, Point3d.Origin)
                Dim id As ObjectId, picked As Point3d = Point3d.Origin
                If TypeOf answer Is ValueTuple(Of ObjectId, Point3d) Then
                    Dim pick = DirectCast(answer, ValueTuple(Of ObjectId, Point3d))
                    id = pick.Item1
                    picked = pick.Item2
                Else
                    id = DirectCast(answer, ObjectId)
                End If
                If options.Allows(id.ObjectClass) Then Return New PromptEntityResult(status, id, picked)
                Messages.Add(options.RejectMessage)
            Loop
        End Function

        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Dim answer As Object = Nothing
            Dim status As PromptStatus = NextAnswer(options.Message, answer)
            If status <> PromptStatus.OK Then Return New PromptPointResult(status, Point3d.Origin)
            Return New PromptPointResult(status, DirectCast(answer, Point3d))
        End Function

        Public Function GetDistance(ByVal message As String) As PromptDoubleResult
            Return NextNumber(message)
        End Function

        ''' <summary>Each answer is one pick: the jig samples it once and, unless cancelled, updates.</summary>
        Public Function Drag(ByVal jig As Jig) As PromptResult
            Dim status As SamplerStatus = jig.Sample(New JigPrompts(Me))
            Return New PromptResult(If(status = SamplerStatus.Cancel, PromptStatus.Cancel, PromptStatus.OK))
        End Function

        Public Function SelectAll() As PromptSelectionResult
            Return SelectAll(Nothing)
        End Function

        ''' <summary>The live entities of model and paper space that pass the filter; none gives Error.</summary>
        Public Function SelectAll(ByVal filter As SelectionFilter) As PromptSelectionResult
            Dim ids As New List(Of ObjectId)
            For Each id As ObjectId In document.Database.LayoutEntityIds()
                If filter Is Nothing OrElse filter.Matches(id) Then ids.Add(id)
            Next
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids.ToArray()))
        End Function

        ''' <summary>A copy of the current view; changes to it count only once passed to SetCurrentView.</summary>
        Public Function GetCurrentView() As ViewTableRecord
            Dim copy As New ViewTableRecord
            CopyView(view, copy)
            Return copy
        End Function

        Public Sub SetCurrentView(ByVal value As ViewTableRecord)
            CopyView(value, view)
        End Sub

        Private Shared Sub CopyView(ByVal source As ViewTableRecord, ByVal target As ViewTableRecord)
            target.CenterPoint = source.CenterPoint
            target.Width = source.Width
            target.Height = source.Height
            target.ViewDirection = source.ViewDirection
            target.Target = source.Target
            target.ViewTwist = source.ViewTwist
        End Sub
    End Class
End Namespace
