' Stand-in for AutoCAD's .NET API: the open drawings and the active one.
Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class DocumentCollection
        Friend Sub New()
        End Sub

        ''' <summary>The active drawing; Nothing until a drawing is opened.</summary>
        Public Property MdiActiveDocument As Document

        ''' <summary>Opens a new blank drawing and makes it the active one.</summary>
        Public Function Add(ByVal name As String) As Document
            Dim document As New Document()
            MdiActiveDocument = document
            Return document
        End Function
    End Class
End Namespace
