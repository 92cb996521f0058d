' Groups shared AutoCAD helpers for drawing entities, managing layers, layer filters and groups,
' and selecting objects, all called on the class without an instance. As written, each function
' returns a fixed value: True for the drawing functions and SetLayerData, Nothing for the rest.
' The subroutines have empty bodies. No method reads its arguments or touches the drawing
' database, and no call order is required between them.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.LayerManager

Namespace PelneNo
Public Class Entities
#Region "Constants"
    ''' <summary>
    ''' Lists the characters a layer name may not contain. In the literal, the doubled quote stands
    ''' for one double-quote character, so the set holds thirteen characters.
    ''' </summary>
    Public Const LAYER_FORBIDDEN_CHARS = "<>/|\`"":;?*,="
#End Region

#Region "Public Methods"
#Region "Draw New Entities"
    ''' <summary>
    ''' Returns True without drawing anything, so a True result does not show that a line was added.
    ''' </summary>
    Public Shared Function InsertLine() As Boolean
        Return True
    End Function

    Public Shared Function InsertPolyLine() As Boolean
        Return True
    End Function

    Public Shared Function InsertHatch(ByVal sHatchPattern As String, ByVal dScale As Double) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning Nothing from a function typed ObjectId yields the default ObjectId, which equals
    ''' ObjectId.Null, not a missing reference.
    ''' </summary>
    Public Shared Function GetLinetype(ByVal sLinetypeName As String, ByVal sLinetypeFilename As String) As ObjectId
        Return Nothing
    End Function

#End Region

#Region "Layers"
    ''' <summary>
    ''' Ignores sLayer and sReplace and returns Nothing instead of a name.
    ''' </summary>
    Public Shared Function CheckLayerName(sLayer As String, sReplace As String) As String
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives the default (null) ObjectId for any name, so callers cannot tell an existing layer
    ''' from a new one.
    ''' </summary>
    Public Shared Function GetLayer(ByVal sLayerName As String, ByVal sDescription As String, ByVal sLinetypePath As String, ByVal nLineWeight As LineWeight, ByVal nColor As Integer) As ObjectId
        Return Nothing
    End Function
    ''' <summary>
    ''' Takes the line weight as an Integer, while GetLayer takes the LineWeight enumeration.
    ''' </summary>
    Public Shared Function CreateToolsLayer( _
                                            ByVal sfunctionName As String, _
                                            ByVal sFunctionDescription As String, _
                                            ByVal ncolor As Integer, _
                                            ByVal slinetype As String, _
                                            ByVal nlineweight As Integer) As ObjectId

        Return Nothing
    End Function
    Public Shared Function SetLayerData(ByVal oLayerID As ObjectId, _
    ByVal sObjectType As String, _
    ByVal sOwner As String, _
    ByVal sLayerCode As String, _
    ByVal sLayerDescription As String) As Boolean

        Return True
    End Function

    Public Shared Function GetLayerData(sLayerName As String) As XLayerData
        Return Nothing
    End Function

    Public Shared Sub LayerFilter(ByVal sRootName As String, ByVal sRootExpression As String, ByVal sFilterName As String, ByVal sFilterExpression As String, ByVal oLayerId As ObjectId)

    End Sub

    Public Shared Function CreateLayerFilter(sFilterName As String, sExpression As String) As LayerFilter
        Return Nothing
    End Function

    Public Shared Function CreateGroupFilter(sGroupName As String) As LayerGroup
        Return Nothing
    End Function

    ''' <summary>
    ''' This overload and the next differ only by the ByRef parameter type, LayerFilterCollection
    ''' versus LayerFilter. Neither reassigns the caller's reference.
    ''' </summary>
    Public Shared Function GetLayerFilter(ByRef acLayerFilters As LayerFilterCollection, ByVal sFilterName As String) As LayerFilter
        Return Nothing
    End Function

    Public Shared Function GetLayerFilter(ByRef acLayerFilter As LayerFilter, ByVal sFilterName As String) As LayerFilter
        Return Nothing
    End Function

    Public Shared Sub SetFilterName(lstFilters As ArrayList, oLayerId As ObjectId)

    End Sub

#End Region

#Region "Selections"
    ''' <summary>
    ''' Each of the four SingleSelect overloads returns Nothing, so callers must treat Nothing as
    ''' "no entity picked".
    ''' </summary>
    Public Shared Function SingleSelect() As Entity
        Return Nothing
    End Function
    Public Shared Function SingleSelect(sPrompt As String) As Entity
        Return Nothing

    End Function
    Public Shared Function SingleSelect(selFilter As SelectionFilter) As Entity
        Return Nothing
    End Function
    Public Shared Function SingleSelect(selFilter As SelectionFilter, sPrompt As String) As Entity
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing, not an empty collection, so Count cannot be read without a null check.
    ''' </summary>
    Public Shared Function PickfirstSelection(selFilter As SelectionFilter) As ObjectIdCollection
        Return Nothing
    End Function
    Public Shared Function SelectObjectsOnscreen() As ObjectIdCollection
        Return Nothing
    End Function

    Public Shared Function SelectObjectsOnscreen(selFilter As SelectionFilter) As ObjectIdCollection
        Return Nothing
    End Function

#End Region

#Region "Objects Manipulation"
    Public Shared Sub CreateGroup(sName As String, oidGroup As ObjectIdCollection)

    End Sub
#End Region
#End Region
End Class
End Namespace
