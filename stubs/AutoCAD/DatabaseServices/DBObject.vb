' Stand-in for AutoCAD's .NET API: DBObject (owner, erase state, open mode, xdata per registered application).
Namespace Autodesk.AutoCAD.DatabaseServices
    Public MustInherit Class DBObject
        Implements IDisposable

        Friend databaseValue As Database
        Friend owner As DBObject
        Friend handleValue As Long
        Friend erased As Boolean
        Friend isNew As Boolean
        ''' <summary>-1 closed, else the OpenMode.</summary>
        Friend openState As Integer = -1
        ''' <summary>All xdata in order: for each application a 1001 name followed by its values.</summary>
        Private xdataValues As New List(Of TypedValue)

        Public ReadOnly Property Database As Database
            Get
                Return databaseValue
            End Get
        End Property

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If databaseValue Is Nothing Then Return ObjectId.Null
                Return New ObjectId(Me)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(handleValue)
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return erased
            End Get
        End Property

        Public ReadOnly Property IsNewObject As Boolean
            Get
                Return isNew
            End Get
        End Property

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return openState = OpenMode.ForWrite
            End Get
        End Property

        Friend ReadOnly Property IsLive As Boolean
            Get
                Return databaseValue IsNot Nothing AndAlso Not erased
            End Get
        End Property

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Sub [Erase](ByVal erasing As Boolean)
            AssertWriteEnabled()
            erased = erasing
        End Sub

        Public Sub UpgradeOpen()
            openState = OpenMode.ForWrite
        End Sub

        Public Sub DowngradeOpen()
            openState = OpenMode.ForRead
        End Sub

        ''' <summary>The live entities of the database that use this object (as layer or as block).</summary>
        Public ReadOnly Property ReferenceCount As Integer
            Get
                If databaseValue Is Nothing Then Return 0
                Return databaseValue.AllEntities().Count(Function(entity) entity.Refers(Me))
            End Get
        End Property

        ''' <summary>
        ''' Get: every application's group, Nothing when there is none. Set: each 1001 group of the buffer
        ''' replaces that application's data; a group with only the name removes it. The application must be
        ''' registered in the database.
        ''' </summary>
        Public Property XData As ResultBuffer
            Get
                If xdataValues.Count = 0 Then Return Nothing
                Return New ResultBuffer(xdataValues.ToArray())
            End Get
            Set(ByVal value As ResultBuffer)
                If value Is Nothing Then Return
                Dim groups As List(Of List(Of TypedValue)) = SplitGroups(value.AsArray())
                For Each group As List(Of TypedValue) In groups
                    Dim appName As String = CStr(group(0).Value)
                    If databaseValue IsNot Nothing AndAlso Not databaseValue.RegAppTableObject.Has(appName) Then
                        Throw New InvalidOperationException("eRegappIdNotFound: " & appName)
                    End If
                    Dim kept As New List(Of TypedValue)
                    For Each other As List(Of TypedValue) In SplitGroups(xdataValues.ToArray())
                        If Not String.Equals(CStr(other(0).Value), appName, StringComparison.OrdinalIgnoreCase) Then kept.AddRange(other)
                    Next
                    If group.Count > 1 Then kept.AddRange(group)
                    xdataValues = kept
                Next
            End Set
        End Property

        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            For Each group As List(Of TypedValue) In SplitGroups(xdataValues.ToArray())
                If String.Equals(CStr(group(0).Value), applicationName, StringComparison.OrdinalIgnoreCase) Then
                    Return New ResultBuffer(group.ToArray())
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function SplitGroups(ByVal values As TypedValue()) As List(Of List(Of TypedValue))
            Dim groups As New List(Of List(Of TypedValue))
            For Each value As TypedValue In values
                If value.TypeCode = DxfCode.ExtendedDataRegAppName Then
                    groups.Add(New List(Of TypedValue) From {value})
                ElseIf groups.Count = 0 Then
                    Throw New ArgumentException("eBadDxfSequence: xdata must start with a 1001 application name")
                Else
                    groups(groups.Count - 1).Add(value)
                End If
            Next
            Return groups
        End Function

        ''' <summary>Does nothing: objects of a transaction close with it.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Sub AssertWriteEnabled()
            If databaseValue IsNot Nothing AndAlso openState <> OpenMode.ForWrite Then
                Throw New InvalidOperationException("eNotOpenForWrite: " & Me.GetType().Name)
            End If
        End Sub

        Friend Sub CheckOpen(ByVal openErased As Boolean)
            If databaseValue Is Nothing Then Throw New InvalidOperationException("eNullObjectId")
            If erased AndAlso Not openErased Then Throw New InvalidOperationException("eWasErased")
        End Sub

        Friend Sub Raise(ByVal mode As OpenMode)
            If mode > openState Then openState = mode
        End Sub

        ''' <summary>Called once the object has its database, owner and handle.</summary>
        Friend Overridable Sub OnAddedToDatabase()
        End Sub
    End Class

    Public Enum DxfCode
        Text = 1
        HardPointerId = 340
        ExtendedDataRegAppName = 1001
    End Enum

    Public Structure TypedValue
        Private ReadOnly code As Short
        Private ReadOnly data As Object

        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            code = CShort(typeCode)
            data = value
        End Sub

        Public ReadOnly Property TypeCode As Short
            Get
                Return code
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return data
            End Get
        End Property
    End Structure

    Public NotInheritable Class ResultBuffer
        Implements IEnumerable(Of TypedValue)

        Private ReadOnly values As New List(Of TypedValue)

        Public Sub New(ByVal ParamArray values As TypedValue())
            Me.values.AddRange(values)
        End Sub

        Public Function AsArray() As TypedValue()
            Return values.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TypedValue) Implements IEnumerable(Of TypedValue).GetEnumerator
            Return values.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Xrecord
        Inherits DBObject

        Private dataValues As New List(Of TypedValue)

        ''' <summary>Nothing while the record holds no data.</summary>
        Public Property Data As ResultBuffer
            Get
                If dataValues.Count = 0 Then Return Nothing
                Return New ResultBuffer(dataValues.ToArray())
            End Get
            Set(ByVal value As ResultBuffer)
                dataValues = If(value Is Nothing, New List(Of TypedValue), New List(Of TypedValue)(value.AsArray()))
            End Set
        End Property
    End Class

    Public Structure DBDictionaryEntry
        Private ReadOnly keyValue As String
        Private ReadOnly idValue As ObjectId

        Public Sub New(ByVal key As String, ByVal value As ObjectId)
            keyValue = key
            idValue = value
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return keyValue
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return idValue
            End Get
        End Property
    End Structure

    ''' <summary>Named entries (keys compared without case) that own their objects; erased objects are left out.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable(Of DBDictionaryEntry)

        Private ReadOnly entries As New List(Of KeyValuePair(Of String, DBObject))

        Private Function IndexOf(ByVal key As String) As Integer
            Return entries.FindIndex(Function(entry) entry.Value.IsLive AndAlso String.Equals(entry.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Adds the object to the database when it is new; an entry with the same key is replaced.</summary>
        Public Function SetAt(ByVal searchKey As String, ByVal newValue As DBObject) As ObjectId
            AssertWriteEnabled()
            Dim index As Integer = IndexOf(searchKey)
            If index >= 0 Then entries.RemoveAt(index)
            entries.Add(New KeyValuePair(Of String, DBObject)(searchKey, newValue))
            If newValue.Database Is Nothing Then Return databaseValue.AddObject(newValue, Me)
            newValue.owner = Me
            Return newValue.ObjectId
        End Function

        Public Function GetAt(ByVal entryName As String) As ObjectId
            Dim index As Integer = IndexOf(entryName)
            If index < 0 Then Throw New KeyNotFoundException("eKeyNotFound: " & entryName)
            Return entries(index).Value.ObjectId
        End Function

        Public Function Contains(ByVal entryName As String) As Boolean
            Return IndexOf(entryName) >= 0
        End Function

        Public Function Remove(ByVal entryName As String) As ObjectId
            AssertWriteEnabled()
            Dim index As Integer = IndexOf(entryName)
            If index < 0 Then Throw New KeyNotFoundException("eKeyNotFound: " & entryName)
            Dim removed As ObjectId = entries(index).Value.ObjectId
            entries.RemoveAt(index)
            Return removed
        End Function

        Public Sub Remove(ByVal objectId As ObjectId)
            AssertWriteEnabled()
            Dim index As Integer = entries.FindIndex(Function(entry) entry.Value Is objectId.Item)
            If index < 0 Then Throw New KeyNotFoundException("eKeyNotFound: " & objectId.ToString())
            entries.RemoveAt(index)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return entries.Where(Function(entry) entry.Value.IsLive).Count()
            End Get
        End Property

        ''' <summary>Runs over a copy, so entries may be removed while enumerating.</summary>
        Public Function GetEnumerator() As IEnumerator(Of DBDictionaryEntry) Implements IEnumerable(Of DBDictionaryEntry).GetEnumerator
            Return entries.Where(Function(entry) entry.Value.IsLive).
                Select(Function(entry) New DBDictionaryEntry(entry.Key, entry.Value.ObjectId)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Group
        Inherits DBObject

        Private ReadOnly members As New List(Of ObjectId)

        ''' <summary>The members that are neither erased nor gone.</summary>
        Public ReadOnly Property NumEntities As Integer
            Get
                ' No member can be added to a group in this stub, so this always gives 0; in
                ' AutoCAD, Group.Append adds entities, and this count includes them.
                Return members.Where(Function(id) id.IsValid AndAlso Not id.IsEffectivelyErased).Count()
            End Get
        End Property
    End Class

    Public Class Material
        Inherits DBObject
    End Class

    Public Class MLeaderStyle
        Inherits DBObject
    End Class

    Public Class MlineStyle
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Public Class TableStyle
        Inherits DBObject
    End Class

    Public Class PlotSettings
        Inherits DBObject
    End Class

    Public MustInherit Class UnderlayDefinition
        Inherits DBObject
        Public Property SourceFileName As String = ""
    End Class

    Public Class PdfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class DwfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class RasterImageDef
        Inherits DBObject
        Public Property SourceFileName As String = ""
    End Class
End Namespace
