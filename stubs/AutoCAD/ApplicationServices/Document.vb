' Stand-in for AutoCAD's .NET API: one open drawing with its database and command line.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Document
        Friend Sub New()
            Database = New Database(True, True)
            Editor = New Editor(Me)
        End Sub

        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor

        ''' <summary>Every string SendStringToExecute was given, oldest first; the stand-in runs none.</summary>
        Public ReadOnly Property SentToExecute As New List(Of String)

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>The lock needs no disposing; disposing it releases nothing that others wait for.</summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            SentToExecute.Add(command)
        End Sub
    End Class

    Public NotInheritable Class DocumentLock
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
