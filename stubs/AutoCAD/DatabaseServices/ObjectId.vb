' Stand-in for AutoCAD's .NET API: ObjectId, Handle, ObjectIdCollection and OpenMode of the in-memory drawing.
Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Structure Handle
        Private ReadOnly handleValue As Long

        Public Sub New(ByVal value As Long)
            handleValue = value
        End Sub

        Public ReadOnly Property Value As Long
            Get
                Return handleValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return handleValue.ToString("X")
        End Function
    End Structure

    ''' <summary>Names one object of a database; Null names none.</summary>
    Public Structure ObjectId
        Private ReadOnly target As DBObject

        Friend Sub New(ByVal target As DBObject)
            Me.target = target
        End Sub

        Public Shared ReadOnly Null As ObjectId

        Friend ReadOnly Property Item As DBObject
            Get
                Return target
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return target Is Nothing
            End Get
        End Property

        ''' <summary>True while the object belongs to a database (an aborted addition makes it invalid).</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return target IsNot Nothing AndAlso target.Database IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return target IsNot Nothing AndAlso target.IsErased
            End Get
        End Property

        ''' <summary>Erased itself or through an erased owner (an entity of an erased block).</summary>
        Public ReadOnly Property IsEffectivelyErased As Boolean
            Get
                Dim current As DBObject = target
                While current IsNot Nothing
                    If current.IsErased Then Return True
                    current = current.owner
                End While
                Return False
            End Get
        End Property

        Public ReadOnly Property ObjectClass As Global.Autodesk.AutoCAD.Runtime.RXClass
            Get
                If target Is Nothing Then Return Nothing
                Return Global.Autodesk.AutoCAD.Runtime.RXClass.GetClass(target.GetType())
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                If target Is Nothing Then Return Nothing
                Return target.Database
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                If target Is Nothing Then Return New Handle(0)
                Return target.Handle
            End Get
        End Property

        ''' <summary>Opens the object through the top transaction of its database.</summary>
        Public Function GetObject(ByVal mode As OpenMode) As DBObject
            Return GetObject(mode, False)
        End Function

        Public Function GetObject(ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            ' In AutoCAD these failures throw Autodesk.AutoCAD.Runtime.Exception with an
            ' ErrorStatus, but this stub throws InvalidOperationException with the status name as
            ' its message.
            If Not IsValid Then Throw New InvalidOperationException("eNullObjectId")
            Dim top As Transaction = target.Database.TransactionManager.TopTransaction
            If top Is Nothing Then Throw New InvalidOperationException("eNoActiveTransactions")
            Return top.GetObject(Me, mode, openErased)
        End Function

        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.target Is b.target
        End Operator

        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.target IsNot b.target
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Me = DirectCast(obj, ObjectId)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Global.System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(target)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & Handle.Value & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)

        Public Sub New()
        End Sub
    End Class
End Namespace
