' Stand-in for AutoCAD's .NET API: transactions that keep what is committed and undo what is aborted.
Imports System.Reflection

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Class TransactionManager
        Private ReadOnly databaseValue As Database
        Private ReadOnly started As New List(Of Transaction)

        Friend Sub New(ByVal database As Database)
            databaseValue = database
        End Sub

        Public Function StartTransaction() As Transaction
            Dim transaction As New Transaction(Me)
            started.Add(transaction)
            Return transaction
        End Function

        ''' <summary>The innermost running transaction, Nothing when none runs.</summary>
        Public ReadOnly Property TopTransaction As Transaction
            Get
                If started.Count = 0 Then Return Nothing
                Return started(started.Count - 1)
            End Get
        End Property

        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            ' Failures in this class and in Transaction throw InvalidOperationException with the
            ' status name as the message. AutoCAD throws Autodesk.AutoCAD.Runtime.Exception
            ' carrying an ErrorStatus, so a Catch on that type will not see these failures.
            If TopTransaction Is Nothing Then Throw New InvalidOperationException("eNoActiveTransactions")
            TopTransaction.AddNewlyCreatedDBObject(obj, add)
        End Sub

        ''' <summary>Takes an ended transaction off the stack and gives the one it was nested in.</summary>
        Friend Function Finish(ByVal ended As Transaction) As Transaction
            Dim index As Integer = started.IndexOf(ended)
            started.RemoveAt(index)
            If index = 0 Then Return Nothing
            Return started(index - 1)
        End Function
    End Class

    ''' <summary>
    ''' Every object it opens is remembered as it was; Abort (or Dispose without Commit) puts those objects
    ''' back and takes the objects added meanwhile out of the database. A nested transaction's commit hands
    ''' its changes to the enclosing one, so they last only if that one commits too.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Private ReadOnly manager As TransactionManager
        Private ReadOnly states As New Dictionary(Of DBObject, ObjectState)
        Private ReadOnly addedObjects As New List(Of DBObject)
        Private ReadOnly openedObjects As New HashSet(Of DBObject)
        Private ended As Boolean

        Friend Sub New(ByVal manager As TransactionManager)
            Me.manager = manager
        End Sub

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            If id.IsNull Then Throw New InvalidOperationException("eNullObjectId")
            Dim item As DBObject = id.Item
            item.CheckOpen(openErased)
            If Not states.ContainsKey(item) AndAlso Not addedObjects.Contains(item) Then states(item) = New ObjectState(item)
            openedObjects.Add(item)
            item.Raise(mode)
            Return item
        End Function

        ''' <summary>
        ''' forceOpenOnLockedLayer is ignored here. In AutoCAD, opening an entity on a locked layer
        ''' ForWrite fails with eOnLockedLayer unless this argument is True, so that failure never
        ''' happens against this stub.
        ''' </summary>
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean, ByVal forceOpenOnLockedLayer As Boolean) As DBObject
            Return GetObject(id, mode, openErased)
        End Function

        ''' <summary>Objects join the database when appended or set; this only hands a resident one to the transaction, and refuses one that is not.</summary>
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            If add AndAlso obj.Database Is Nothing Then Throw New InvalidOperationException("eNotInDatabase")
            If add Then Added(obj)
        End Sub

        Friend Sub Added(ByVal item As DBObject)
            If Not addedObjects.Contains(item) Then addedObjects.Add(item)
        End Sub

        Public Sub Commit()
            Finish(True)
        End Sub

        Public Sub Abort()
            Finish(False)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Finish(False)
        End Sub

        Private Sub Finish(ByVal keep As Boolean)
            If ended Then Return
            ended = True
            Dim outer As Transaction = manager.Finish(Me)
            If Not keep Then
                For Each state As ObjectState In states.Values
                    state.Restore()
                Next
                For Each item As DBObject In addedObjects
                    item.databaseValue = Nothing
                    item.owner = Nothing
                Next
            End If
            If outer IsNot Nothing Then
                outer.openedObjects.UnionWith(openedObjects)
                If keep Then
                    For Each pair As KeyValuePair(Of DBObject, ObjectState) In states
                        If Not outer.states.ContainsKey(pair.Key) AndAlso Not outer.addedObjects.Contains(pair.Key) Then outer.states.Add(pair.Key, pair.Value)
                    Next
                    For Each item As DBObject In addedObjects
                        outer.Added(item)
                    Next
                End If
                Return
            End If
            For Each item As DBObject In openedObjects.Concat(addedObjects)
                item.openState = -1
                item.isNew = False
            Next
        End Sub
    End Class

    ''' <summary>The field values of one object, lists copied, to put back on abort.</summary>
    Friend NotInheritable Class ObjectState
        Private Shared ReadOnly fieldsByType As New Dictionary(Of Type, FieldInfo())
        Private ReadOnly target As DBObject
        Private ReadOnly values As Object()

        Friend Sub New(ByVal target As DBObject)
            Me.target = target
            values = FieldsOf(target.GetType()).Select(Function(field) CopyOf(field.GetValue(target))).ToArray()
        End Sub

        Friend Sub Restore()
            Dim fields As FieldInfo() = FieldsOf(target.GetType())
            For index As Integer = 0 To fields.Length - 1
                fields(index).SetValue(target, CopyOf(values(index)))
            Next
        End Sub

        Private Shared Function FieldsOf(ByVal type As Type) As FieldInfo()
            SyncLock fieldsByType
                If Not fieldsByType.ContainsKey(type) Then
                    Dim fields As New List(Of FieldInfo)
                    Dim current As Type = type
                    While current IsNot Nothing
                        fields.AddRange(current.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                        current = current.BaseType
                    End While
                    fieldsByType(type) = fields.ToArray()
                End If
                Return fieldsByType(type)
            End SyncLock
        End Function

        Private Shared Function CopyOf(ByVal value As Object) As Object
            If TypeOf value Is System.Collections.IList AndAlso value.GetType().IsGenericType Then Return Activator.CreateInstance(value.GetType(), value)
            Return value
        End Function
    End Class
End Namespace
