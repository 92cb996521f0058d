' Stand-in for AutoCAD's .NET API: the symbol tables (blocks, layers, linetypes, text and dimension styles,
' registered applications) and their records, and the view record of the editor's current view.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices
    ''' <summary>Records by name (compared without case); erased records are left out.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements System.Collections.IEnumerable

        Private ReadOnly records As New List(Of SymbolTableRecord)

        Friend Function LiveRecords() As List(Of SymbolTableRecord)
            Return records.Where(Function(record) record.IsLive).ToList()
        End Function

        Private Function Find(ByVal name As String) As SymbolTableRecord
            Return records.FirstOrDefault(Function(record) record.IsLive AndAlso String.Equals(record.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Has(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(ByVal key As String) As ObjectId
            Get
                Dim record As SymbolTableRecord = Find(key)
                ' In AutoCAD a missing name throws Autodesk.AutoCAD.Runtime.Exception with
                ' eKeyNotFound, but this stub throws KeyNotFoundException.
                If record Is Nothing Then Throw New KeyNotFoundException("eKeyNotFound: " & key)
                Return record.ObjectId
            End Get
        End Property

        Public Function Add(ByVal value As SymbolTableRecord) As ObjectId
            AssertWriteEnabled()
            ' In AutoCAD an empty or duplicate name raises Autodesk.AutoCAD.Runtime.Exception, but
            ' this stub throws ArgumentException with the status name in the message.
            If String.IsNullOrEmpty(value.Name) Then Throw New ArgumentException("eInvalidInput: a record needs a name")
            If Has(value.Name) Then Throw New ArgumentException("eDuplicateRecordName: " & value.Name)
            records.Add(value)
            Return databaseValue.AddObject(value, Me)
        End Function

        ''' <summary>The ids of the live records, over a copy.</summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return LiveRecords().Select(Function(record) record.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class DimStyleTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    ''' <summary>A block definition or layout: its entities in drawing order.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements System.Collections.IEnumerable

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Private ReadOnly entities As New List(Of Entity)

        Friend Function LiveEntities() As List(Of Entity)
            Return entities.Where(Function(item) item.IsLive).ToList()
        End Function

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return Name.StartsWith(ModelSpace, StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith(PaperSpace, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return Name.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property

        Public ReadOnly Property IsExternalReference As Boolean
            Get
                ' This stub always returns False, unlike AutoCAD, which returns True for the block
                ' of an attached external reference.
                Return False
            End Get
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return entities.Any(Function(item) item.IsLive AndAlso TypeOf item Is AttributeDefinition)
            End Get
        End Property

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            AssertWriteEnabled()
            entities.Add(entity)
            Return databaseValue.AddObject(entity, Me)
        End Function

        ''' <summary>The ids of the live entities, over a copy.</summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return LiveEntities().Select(Function(item) item.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Description As String = ""
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class DimStyleTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    ''' <summary>A view: its centre and size in view coordinates, looking along ViewDirection at Target.</summary>
    Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Public Property CenterPoint As Point2d
        Public Property Height As Double
        Public Property Width As Double
        Public Property ViewDirection As Vector3d = Vector3d.ZAxis
        Public Property Target As Point3d
        Public Property ViewTwist As Double
    End Class
End Namespace
