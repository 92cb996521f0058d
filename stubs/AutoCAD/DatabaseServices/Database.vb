' Stand-in for AutoCAD's .NET API: Database (a plain in-memory drawing) and HostApplicationServices.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices
    Public NotInheritable Class Database
        Implements IDisposable

        Private lastHandle As Long
        Private ReadOnly transactions As TransactionManager
        Private ReadOnly blocks, layers, linetypes, textStyles, dimStyles, regApps As SymbolTable
        Private ReadOnly namedObjects As DBDictionary
        Private ReadOnly dictionaryIds As New Dictionary(Of String, ObjectId)
        Private modelSpaceId As ObjectId
        Private ReadOnly objectsByHandle As New Dictionary(Of Long, DBObject)

        Public Property Clayer As ObjectId
        Public Property Textstyle As ObjectId
        Public Property Dimstyle As ObjectId
        Public Property MLeaderstyle As ObjectId
        Public Property Tablestyle As ObjectId
        Public Property CmlstyleID As ObjectId

        ''' <summary>
        ''' A new drawing. With buildDefaultDrawing it holds what a blank drawing holds: *Model_Space and
        ''' *Paper_Space, layer 0, linetypes ByBlock, ByLayer and Continuous, text and dimension style
        ''' Standard, application ACAD, and the named objects dictionary with its style dictionaries.
        ''' </summary>
        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            ' The noDocument argument is ignored here; in AutoCAD it decides whether the new
            ' database is tied to the current document.
            transactions = New TransactionManager(Me)
            blocks = AddRoot(New BlockTable())
            layers = AddRoot(New LayerTable())
            linetypes = AddRoot(New LinetypeTable())
            textStyles = AddRoot(New TextStyleTable())
            dimStyles = AddRoot(New DimStyleTable())
            regApps = AddRoot(New RegAppTable())
            namedObjects = AddRoot(New DBDictionary())
            If Not buildDefaultDrawing Then Return

            ' A blank drawing made by AutoCAD also holds layouts, the ACAD_LAYOUT dictionary and
            ' the default materials, but this stub builds none of them. Code that looks them up in
            ' a stub database finds nothing.
            modelSpaceId = AddRecord(blocks, New BlockTableRecord(), BlockTableRecord.ModelSpace)
            AddRecord(blocks, New BlockTableRecord(), BlockTableRecord.PaperSpace)
            Clayer = AddRecord(layers, New LayerTableRecord(), "0")
            For Each linetypeName As String In {"ByBlock", "ByLayer", "Continuous"}
                AddRecord(linetypes, New LinetypeTableRecord(), linetypeName)
            Next
            Textstyle = AddRecord(textStyles, New TextStyleTableRecord(), "Standard")
            Dimstyle = AddRecord(dimStyles, New DimStyleTableRecord(), "Standard")
            AddRecord(regApps, New RegAppTableRecord(), "ACAD")
            namedObjects.openState = OpenMode.ForWrite
            For Each dictionaryName As String In {"ACAD_GROUP", "ACAD_MLINESTYLE", "ACAD_TABLESTYLE", "ACAD_MLEADERSTYLE", "ACAD_PLOTSETTINGS", "ACAD_DGNLINESTYLE"}
                dictionaryIds(dictionaryName) = namedObjects.SetAt(dictionaryName, New DBDictionary())
            Next
            For Each item As DBObject In dictionaryIds.Values.Select(Function(id) id.Item).Concat({namedObjects})
                item.openState = -1
            Next
        End Sub

        Private Function AddRoot(Of T As DBObject)(ByVal item As T) As T
            AddObject(item, Nothing)
            item.openState = -1
            Return item
        End Function

        Private Function AddRecord(ByVal table As SymbolTable, ByVal record As SymbolTableRecord, ByVal name As String) As ObjectId
            record.Name = name
            table.openState = OpenMode.ForWrite
            Dim id As ObjectId = table.Add(record)
            table.openState = -1
            record.openState = -1
            Return id
        End Function

        ''' <summary>Makes the object part of this database: owner, handle, and the top transaction undoes it on abort.</summary>
        Friend Function AddObject(ByVal item As DBObject, ByVal owner As DBObject) As ObjectId
            If item.Database IsNot Nothing Then Throw New InvalidOperationException("eAlreadyInDb")
            lastHandle += 1
            item.databaseValue = Me
            item.owner = owner
            item.handleValue = lastHandle
            objectsByHandle(lastHandle) = item
            item.erased = False
            item.openState = OpenMode.ForWrite
            Dim top As Transaction = transactions.TopTransaction
            item.isNew = top IsNot Nothing
            If top IsNot Nothing Then top.Added(item)
            item.OnAddedToDatabase()
            Return item.ObjectId
        End Function

        ''' <summary>The next handle to be handed out.</summary>
        Public ReadOnly Property Handseed As Handle
            Get
                Return New Handle(lastHandle + 1)
            End Get
        End Property

        ''' <summary>True for every object the database holds, erased ones included.</summary>
        Public Function TryGetObjectId(ByVal objHandle As Handle, ByRef id As ObjectId) As Boolean
            Dim item As DBObject = Nothing
            If objectsByHandle.TryGetValue(objHandle.Value, item) AndAlso item.Database Is Me Then
                id = item.ObjectId
                Return True
            End If
            id = ObjectId.Null
            Return False
        End Function

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return transactions
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return blocks.ObjectId
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return layers.ObjectId
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return linetypes.ObjectId
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return textStyles.ObjectId
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return dimStyles.ObjectId
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return regApps.ObjectId
            End Get
        End Property

        Friend ReadOnly Property LayerTableObject As SymbolTable
            Get
                Return layers
            End Get
        End Property

        Friend ReadOnly Property RegAppTableObject As SymbolTable
            Get
                Return regApps
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return namedObjects.ObjectId
            End Get
        End Property

        Private Function DictionaryId(ByVal name As String) As ObjectId
            Dim id As ObjectId = ObjectId.Null
            dictionaryIds.TryGetValue(name, id)
            Return id
        End Function

        Public ReadOnly Property GroupDictionaryId As ObjectId
            Get
                Return DictionaryId("ACAD_GROUP")
            End Get
        End Property

        Public ReadOnly Property MLStyleDictionaryId As ObjectId
            Get
                Return DictionaryId("ACAD_MLINESTYLE")
            End Get
        End Property

        Public ReadOnly Property TableStyleDictionaryId As ObjectId
            Get
                Return DictionaryId("ACAD_TABLESTYLE")
            End Get
        End Property

        Public ReadOnly Property PlotSettingsDictionaryId As ObjectId
            Get
                Return DictionaryId("ACAD_PLOTSETTINGS")
            End Get
        End Property

        Public ReadOnly Property DgnLineStyleDictionaryId As ObjectId
            Get
                Return DictionaryId("ACAD_DGNLINESTYLE")
            End Get
        End Property

        ''' <summary>Model space: the stand-in has no layout switching.</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return modelSpaceId
            End Get
        End Property

        ''' <summary>Lower corner of the model space entities; (1E20, 1E20, 1E20) when there are none.</summary>
        Public ReadOnly Property Extmin As Point3d
            Get
                ' This stub works the extents out afresh on each read. AutoCAD keeps EXTMIN and
                ' EXTMAX as stored header values that change only when the extents are updated,
                ' for example by Database.UpdateExt.
                Dim extents As Extents3d? = ModelSpaceExtents()
                If extents.HasValue Then Return extents.Value.MinPoint
                Return New Point3d(1.0E+20, 1.0E+20, 1.0E+20)
            End Get
        End Property

        ''' <summary>Upper corner of the model space entities; (-1E20, -1E20, -1E20) when there are none.</summary>
        Public ReadOnly Property Extmax As Point3d
            Get
                Dim extents As Extents3d? = ModelSpaceExtents()
                If extents.HasValue Then Return extents.Value.MaxPoint
                Return New Point3d(-1.0E+20, -1.0E+20, -1.0E+20)
            End Get
        End Property

        Private Function ModelSpaceExtents() As Extents3d?
            If modelSpaceId.IsNull Then Return Nothing
            Return Extents3d.Enclosing(DirectCast(modelSpaceId.Item, BlockTableRecord).LiveEntities().SelectMany(Function(item) item.ExtentPoints()))
        End Function

        ''' <summary>The live entities of the live block records, definitions included.</summary>
        Friend Function AllEntities() As IEnumerable(Of Entity)
            Return blocks.LiveRecords().SelectMany(Function(record) DirectCast(record, BlockTableRecord).LiveEntities())
        End Function

        ''' <summary>The live entities of model space and paper space (what a select-all finds).</summary>
        Friend Function LayoutEntityIds() As ObjectId()
            Return blocks.LiveRecords().Where(Function(record) DirectCast(record, BlockTableRecord).IsLayout).
                SelectMany(Function(record) DirectCast(record, BlockTableRecord).LiveEntities()).Select(Function(item) item.ObjectId).ToArray()
        End Function

        ''' <summary>Does nothing: a document's database stays usable after a caller disposes it.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class HostApplicationServices
        Private Shared workingDatabaseValue As Database
        Private Shared ReadOnly services As New HostApplicationServices()

        Public Shared ReadOnly Property Current As HostApplicationServices
            Get
                Return services
            End Get
        End Property

        ''' <summary>The stand-in's own key below HKEY_CURRENT_USER, where a host keeps its user settings.</summary>
        Public ReadOnly Property UserRegistryProductRootKey As String
            Get
                Return "Software\AutoCAD.StandIn\R1\ACAD-0000:409"
            End Get
        End Property

        ''' <summary>The database set here, else the active document's database.</summary>
        Public Shared Property WorkingDatabase As Database
            Get
                If workingDatabaseValue IsNot Nothing Then Return workingDatabaseValue
                Dim document As Global.Autodesk.AutoCAD.ApplicationServices.Document = Global.Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                If document Is Nothing Then Return Nothing
                Return document.Database
            End Get
            Set(ByVal value As Database)
                workingDatabaseValue = value
            End Set
        End Property
    End Class
End Namespace
