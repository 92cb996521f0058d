' Stand-in for AutoCAD's .NET API: selection sets and the filter that picks entities by DXF codes.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.EditorInput
    Public NotInheritable Class SelectionSet
        Private ReadOnly ids As ObjectId()

        Friend Sub New(ByVal ids As ObjectId())
            Me.ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return CType(ids.Clone(), ObjectId())
        End Function
    End Class

    ''' <summary>
    ''' Keeps the entities that match every value: code 0 against the class's DXF name, code 8
    ''' against the layer name. A value may hold several patterns split by commas, each with the
    ''' wildcards * ? # and [...]; case is ignored. Other codes are not supported.
    ''' </summary>
    Public NotInheritable Class SelectionFilter
        Private ReadOnly values As TypedValue()

        Public Sub New(ByVal value As TypedValue())
            values = value
        End Sub

        Friend Function Matches(ByVal id As ObjectId) As Boolean
            Dim entity As Entity = DirectCast(id.Item, Entity)
            For Each value As TypedValue In values
                Dim actual As String
                Select Case CInt(value.TypeCode)
                    Case 0
                        actual = entity.ObjectId.ObjectClass.DxfName
                    Case 8
                        actual = entity.Layer
                    Case Else
                        Throw New NotSupportedException("Selection filter code " & value.TypeCode & " is not supported.")
                End Select
                Dim text As String = actual.ToUpperInvariant()
                If Not CStr(value.Value).Split(","c).Any(Function(pattern) text Like pattern.Trim().ToUpperInvariant()) Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace
