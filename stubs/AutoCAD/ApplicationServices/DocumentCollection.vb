' Stand-in for AutoCAD's .NET API: the open drawings and the active one.
Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class DocumentCollection
        Private ReadOnly documents As New List(Of Document)

        Friend Sub New()
        End Sub

        ''' <summary>The active drawing; Nothing until a drawing is opened.</summary>
        Public Property MdiActiveDocument As Document

        Public ReadOnly Property Count As Integer
            Get
                Return documents.Count
            End Get
        End Property

        ''' <summary>Opens a new blank drawing with this name and makes it the active one.</summary>
        Public Function Add(ByVal name As String) As Document
            Dim document As New Document(name)
            documents.Add(document)
            MdiActiveDocument = document
            Return document
        End Function
    End Class
End Namespace
