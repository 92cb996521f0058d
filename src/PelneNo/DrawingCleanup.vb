' Removes unused or unwanted content from an AutoCAD drawing database: registered application
' names, empty block definitions, unused layers, linetypes and styles, empty groups, blank MText,
' external references, underlay and raster image objects, and degenerate curves. Callers pass a
' PurgeItem flag set, by value or by name, to a Purge overload. The fullest overload loops nTimes
' and calls one private routine per set flag, in a fixed order. Most routines first collect
' candidate ids in a read-only transaction, then erase them in later transactions. Entity ids are
' gathered by AllEntityIds, and symbol records or dictionaries are found by handle through
' GetObjectsOfType.
Imports System.IO
Imports System.Windows.Forms
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acDbServ = Autodesk.AutoCAD.DatabaseServices
Imports acEdit = Autodesk.AutoCAD.EditorInput
Imports acGeom = Autodesk.AutoCAD.Geometry
Imports RXClass = Autodesk.AutoCAD.Runtime.RXClass
Imports RXObject = Autodesk.AutoCAD.Runtime.RXObject

Namespace PelneNo
    ''' <summary>
    ''' Holds only Shared members and nested types, so every call works on the database passed in or
    ''' on the active document's database. The two Shared fields below are common to all callers in
    ''' the process.
    ''' </summary>
    Public Class DrawingCleanup
        Public Structure ads_name
            Dim a As IntPtr
            Dim b As IntPtr
        End Structure

        ''' <summary>
        ''' Each member is a distinct power of two, so members combine with Or: Layers Or Linetypes
        ''' is 8 + 16 = 24, and Purge runs both steps for it. All is 33554431, which is 2^25 - 1, so
        ''' it has every bit set from ApplicationName (1) up to ZeroLengthCurves (16777216). Text
        ''' given to the string Purge overloads is parsed against these names.
        ''' </summary>
        <Flags()> _
        Public Enum PurgeItem
            None = 0
            ApplicationName = 1
            Blocks = 2
            DimStyles = 4
            Layers = 8
            Linetypes = 16
            DgnLineStyles = 32
            Materials = 64
            MleaderStyle = 128
            MLineStyle = 256
            TableStyle = 512
            TextStyles = 1024
            Shapes = 2048
            VisualStyles = 4096
            SectionViewstyles = 8192
            DetailViewstyles = 16384
            Groups = 32768
            AnnotativeScales = 65536
            EmptyText = 131072
            PageSetups = 262144
            ExternalReference = 524288
            PdfReference = 1048576
            RasterImage = 2097152
            DwfReference = 4194304
            DgnReference = 8388608
            ZeroLengthCurves = 16777216
            All = 33554431
        End Enum

        ''' <summary>
        ''' Shared across every call. PurgeRegisteredApplicationNames sets it to Nothing on entry,
        ''' and its last phase erases it only when it is not Nothing.
        ''' </summary>
        Private Shared toDeleteEntity As acDbServ.Entity = Nothing
        ''' <summary>
        ''' Shared id of a registered application record whose name holds a null character. It is
        ''' reset at the start of each scan and overwritten by each later match, so only the last
        ''' one found is kept. The final phase of PurgeRegisteredApplicationNames erases it.
        ''' </summary>
        Private Shared toDeleteRegAppId As acDbServ.ObjectId = acDbServ.ObjectId.Null

        ''' <summary>
        ''' Parses the flag text case-insensitively with Enum.Parse, so "layers", the comma list
        ''' "Layers, Linetypes" or the number "24" all work. Unknown text throws ArgumentException
        ''' before anything is purged. Runs one pass on the active document's database.
        ''' </summary>
        Public Shared Sub Purge(ByVal sPurgeItems As String)
            Purge(CType([Enum].Parse(GetType(PurgeItem), sPurgeItems, True), PurgeItem))
        End Sub

        ''' <summary>
        ''' Same parsing as the overload above, but runs one pass on the given database.
        ''' </summary>
        Public Shared Sub Purge(ByVal sPurgeItems As String, ByRef acDatabase As acDbServ.Database)
            Purge(CType([Enum].Parse(GetType(PurgeItem), sPurgeItems, True), PurgeItem), acDatabase)
        End Sub

        Public Shared Sub Purge(ByVal ePurgeItem As PurgeItem)
            Purge(ePurgeItem, 1)
        End Sub

        ''' <summary>
        ''' Reads MdiActiveDocument on each call, so a document must be open and active; with none
        ''' open, the Database access fails before any purge step runs.
        ''' </summary>
        Public Shared Sub Purge(ByVal ePurgeItem As PurgeItem, ByVal nTimes As Integer)
            Purge(ePurgeItem, nTimes, acApp.DocumentManager.MdiActiveDocument.Database)
        End Sub

        Public Shared Sub Purge(ByVal ePurgeItem As PurgeItem, ByRef acDatabase As acDbServ.Database)
            Purge(ePurgeItem, 1, acDatabase)
        End Sub

        ''' <summary>
        ''' Runs nTimes passes; zero or a negative count runs none. Within a pass the steps always
        ''' go in the order written below, whatever order the flags were combined in. Each step
        ''' judges use from the database as it stands when that step runs, so items freed by an
        ''' erase can be found by a later step or a later pass. An exception from a step is not
        ''' caught here and ends the remaining steps and passes.
        ''' </summary>
        Public Shared Sub Purge(ByVal ePurgeItem As PurgeItem, ByVal nTimes As Integer, ByRef acDatabase As acDbServ.Database)

            For nLoop = 1 To nTimes
                ' The equality test against All is only a shortcut: All has every bit set, so the
                ' And test would pass for it too.
                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.ApplicationName) = PurgeItem.ApplicationName Then
                    PurgeRegisteredApplicationNames(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Blocks) = PurgeItem.Blocks Then
                    PurgeBlocks(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Layers) = PurgeItem.Layers Then
                    PurgeLayers(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Linetypes) = PurgeItem.Linetypes Then
                    PurgeLinetypes(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.DimStyles) = PurgeItem.DimStyles Then
                    PurgeDimStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.DgnLineStyles) = PurgeItem.DgnLineStyles Then
                    PurgeDgnLineStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Materials) = PurgeItem.Materials Then
                    PurgeMaterials(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.MleaderStyle) = PurgeItem.MleaderStyle Then
                    PurgeMultileaderStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.MLineStyle) = PurgeItem.MLineStyle Then
                    PurgeMlineStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.TableStyle) = PurgeItem.TableStyle Then
                    PurgeTableStyles(acDatabase)
                End If

                ' With Shapes also set, as in All, PurgeShapes repeats this text style purge in
                ' the same pass. The repeat skips records already erased, because GetObjectsOfType
                ' leaves erased ids out.
                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.TextStyles) = PurgeItem.TextStyles Then
                    PurgeTextStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Shapes) = PurgeItem.Shapes Then
                    PurgeShapes(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.VisualStyles) = PurgeItem.VisualStyles Then
                    PurgeVisualStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.SectionViewstyles) = PurgeItem.SectionViewstyles Then
                    PurgeSectionViewStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.DetailViewstyles) = PurgeItem.DetailViewstyles Then
                    PurgeDetailViewStyles(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.Groups) = PurgeItem.Groups Then
                    PurgeGroups(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.AnnotativeScales) = PurgeItem.AnnotativeScales Then
                    PurgeAnnotativeScales(acDatabase)
                End If

                ' PurgeEmptyMtext and PurgeExternalReference pick their entities through the
                ' active document's editor with SelectAll. They read entities from what that
                ' editor can select, not from acDatabase itself.
                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.EmptyText) = PurgeItem.EmptyText Then
                    PurgeEmptyMtext(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.PageSetups) = PurgeItem.PageSetups Then
                    PurgePageSetups(acDatabase)
                End If

                ' Xref's
                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.ExternalReference) = PurgeItem.ExternalReference Then
                    PurgeExternalReference(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.PdfReference) = PurgeItem.PdfReference Then
                    PurgePdfReference(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.RasterImage) = PurgeItem.RasterImage Then
                    PurgeRasterImage(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.DwfReference) = PurgeItem.DwfReference Then
                    PurgeDwfReference(acDatabase)
                End If

                If ePurgeItem = PurgeItem.All OrElse (ePurgeItem And PurgeItem.DgnReference) = PurgeItem.DgnReference Then
                    PurgeDgnReference(acDatabase)
                End If

                ' There is no All shortcut here, but All includes this bit (16777216), so All
                ' still reaches ZeroLengthCurves.
                If (ePurgeItem And PurgeItem.ZeroLengthCurves) = PurgeItem.ZeroLengthCurves Then
                    ZeroLengthCurves(acDatabase)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Works in three phases. First, one read-only transaction scans every registered
        ''' application record against every live entity, queuing by name each application that no
        ''' entity carries extended data for. Second, each queued name is looked up again and erased
        ''' in its own transaction. Third, a record whose name holds a null character is erased on
        ''' its own. REGENMODE is set to 0 and the screen refreshed before the scan, and the
        ''' variable is left at 0 when the method returns.
        ''' </summary>
        Private Shared Sub PurgeRegisteredApplicationNames(ByRef acDatabase As acDbServ.Database)
            acApp.SetSystemVariable("REGENMODE", 0)
            acApp.UpdateScreen()
            toDeleteEntity = Nothing

            Dim foundRegisterdApplications As New List(Of String)()
            Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim regAppTable As acDbServ.RegAppTable = TryCast(tr.GetObject(acDatabase.RegAppTableId, acDbServ.OpenMode.ForRead), acDbServ.RegAppTable)
                ' The entities of every block record of acDatabase, layouts and block definitions
                ' alike, are read once and checked for each registered application.
                Dim entIds As New acDbServ.ObjectIdCollection()
                AllEntityIds(entIds, acDatabase, tr)

                toDeleteRegAppId = Nothing
                For Each regAppId As acDbServ.ObjectId In regAppTable
                    If Not regAppId.IsValid OrElse regAppId.IsErased OrElse regAppId.IsEffectivelyErased Then
                        Continue For
                    End If

                    Dim regAppRecord As acDbServ.RegAppTableRecord = TryCast(tr.GetObject(regAppId, acDbServ.OpenMode.ForRead), acDbServ.RegAppTableRecord)

                    ' som applicationnames have Byte.Zero so a sqlcommand.Parameter chokes
                    If regAppRecord.Name.IndexOf(vbNullChar) > -1 OrElse regAppRecord.Name.IndexOf(Chr(0)) > -1 Then
                        toDeleteRegAppId = regAppId
                    End If

                    Dim regAppUsed As Boolean = False
                    ' Checks the entities one by one and stops at the first one that uses the
                    ' application. The cost is the number of applications times the number of
                    ' entities, since every entity is opened again for each application. Entities
                    ' with no extended data at all are passed over at once.
                    If entIds.Count > 0 Then
                        For Each entId As acDbServ.ObjectId In entIds
                            Dim ent As acDbServ.Entity = DirectCast(tr.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Entity)

                            If ent Is Nothing OrElse ent.XData Is Nothing Then
                                Continue For
                            End If

                            ' Viewports are tested by walking their extended data for
                            ' application-name values (DXF group 1001) and comparing each with the
                            ' record name. Every other entity is asked through
                            ' GetXDataForApplication. Example: an application named only in one
                            ' viewport's data is found by this walk and counts as used.
                            If entId.ObjectClass.DxfName.ToLower() = "viewport" Then
                                Dim vp As acDbServ.Viewport = TryCast(ent, acDbServ.Viewport)
                                If vp Is Nothing Then
                                    Continue For
                                End If

                                Dim buffer As acDbServ.ResultBuffer = vp.XData
                                If buffer Is Nothing Then
                                    Continue For
                                End If

                                For Each tv As acDbServ.TypedValue In buffer
                                    If tv.TypeCode <> acDbServ.DxfCode.ExtendedDataRegAppName Then
                                        Continue For
                                    End If

                                    If tv.Value.ToString() = regAppRecord.Name Then
                                        regAppUsed = True
                                        Exit For
                                    End If
                                Next
                                ' A viewport whose data names only other applications is not a
                                ' use, so the loop moves to the next entity.
                                If Not regAppUsed Then
                                    Continue For
                                End If
                            Else
                                If ent.GetXDataForApplication(regAppRecord.Name) Is Nothing Then
                                    ' the entity has no xdata for the appName
                                    Continue For
                                End If
                            End If

                            regAppUsed = True
                            Exit For
                        Next
                    End If

                    ' When there are no entities, as in an empty drawing, regAppUsed stays False
                    ' and the application is queued for erase.
                    If Not regAppUsed Then
                        foundRegisterdApplications.Add(regAppRecord.Name)
                    End If

                Next
                tr.Commit()
            End Using

            ' Each name is opened again through the table indexer in its own transaction, so every
            ' erase is committed on its own. Nothing here catches an exception. A failed lookup or
            ' erase ends the method before the later names and before the null-character phase.
            For Each regAppName As Object In foundRegisterdApplications
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim regAppTable As acDbServ.RegAppTable = DirectCast(tr.GetObject(acDatabase.RegAppTableId, acDbServ.OpenMode.ForRead, False), acDbServ.RegAppTable)
                    Dim regAppId As acDbServ.ObjectId = regAppTable(regAppName.ToString())
                    If regAppId.IsValid OrElse Not regAppId.IsErased OrElse Not regAppId.IsEffectivelyErased Then
                        Dim regAppTableRecord As acDbServ.RegAppTableRecord = DirectCast(tr.GetObject(regAppId, acDbServ.OpenMode.ForWrite, True), acDbServ.RegAppTableRecord)
                        regAppTableRecord.Erase()
                        tr.Commit()
                    End If
                End Using
            Next

            ' Runs only when the scan flagged a null-character name. The table is opened from the
            ' record id's own database. Every erase attempt below sits in a Try that swallows
            ' failures, and the transaction is committed whether or not the record was erased.
            If toDeleteRegAppId <> Nothing Then
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim regAppTable As acDbServ.RegAppTable = DirectCast(tr.GetObject(toDeleteRegAppId.Database.RegAppTableId, acDbServ.OpenMode.ForRead), acDbServ.RegAppTable)
                    Dim regAppTableRecord As acDbServ.RegAppTableRecord = DirectCast(tr.GetObject(toDeleteRegAppId, acDbServ.OpenMode.ForWrite, False), acDbServ.RegAppTableRecord)
                    If toDeleteEntity IsNot Nothing Then
                        ' we detected a invalid name earlier and need to erase that entity
                        toDeleteEntity.Erase()
                    End If

                    If regAppTableRecord IsNot Nothing AndAlso regAppTableRecord.Name.Length > 32500 Then
                        ' Appnames longer than 32500 characters cause a problem
                        Try
                            regAppTableRecord.Erase()
                        Catch
                            Try
                                ' Renames to a time-based name before trying the erase again. With
                                ' ":", "." and spaces stripped, a long time of 14:05:09 becomes
                                ' 140509, giving RenvaVoChanged140509. The exact text follows the
                                ' current culture.
                                regAppTableRecord.Name = "RenvaVoChanged" & DateTime.Now.ToLongTimeString().Replace(":", "").Replace(".", "").Replace(" ", "")
                                regAppTableRecord.Erase()
                            Catch
                            End Try
                        End Try
                    Else
                        Try
                            regAppTableRecord.Erase()
                        Catch
                        End Try
                    End If
                    tr.Commit()
                End Using
            End If

        End Sub

        ''' <summary>
        ''' Erases block definitions that hold no live entity; layouts and anonymous blocks are
        ''' never queued. Only emptiness decides: the scan does not count references to the block,
        ''' so an empty definition is queued even while it is inserted. Candidates are collected in
        ''' a read-only transaction and then erased together in a second one.
        ''' </summary>
        Private Shared Sub PurgeBlocks(ByRef acDatabase As acDbServ.Database)
            Dim foundBlocks As New List(Of acDbServ.ObjectId)()

            If acDatabase.BlockTableId.IsValid Then
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim blockTable As acDbServ.BlockTable = DirectCast(tr.GetObject(acDatabase.BlockTableId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTable)
                    For Each blockId As acDbServ.ObjectId In blockTable
                        If Not blockId.IsValid OrElse blockId.IsErased OrElse blockId.IsEffectivelyErased Then
                            Continue For
                        End If
                        Dim blockTableRecord As acDbServ.BlockTableRecord = DirectCast(tr.GetObject(blockId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTableRecord)
                        If blockTableRecord.IsLayout Then
                            Continue For
                        End If
                        ' entCount ends as 0 or 1. The loop stops at the first entity that is
                        ' valid and not erased, so one live entity is enough to keep the block.
                        Dim entCount As Integer = 0
                        For Each entId As acDbServ.ObjectId In blockTableRecord
                            If Not entId.IsValid OrElse entId.IsErased OrElse entId.IsEffectivelyErased Then
                                Continue For
                            End If
                            entCount += 1
                            Exit For
                        Next

                        If entCount <> 0 Then
                            Continue For
                        End If

                        ' An annonymous block is not supposed to have zero entities,
                        ' if it does, leave it alone

                        If blockTableRecord.IsAnonymous Then
                            Continue For
                        End If

                        Dim anonymousEntCount As Integer = 0

                        If anonymousEntCount = 0 AndAlso Not blockTableRecord.IsAnonymous Then
                            foundBlocks.Add(blockTableRecord.Id)
                        End If
                    Next
                    tr.Commit()
                End Using
            End If

            ' Each queued id is opened for write through ObjectId.GetObject, which works inside
            ' the top transaction, here tr. Queued ids are block table records, matched by class
            ' name and erased. All erases commit together, and an exception rolls back the whole
            ' batch because the Using disposes tr uncommitted.
            If foundBlocks.Count > 0 Then
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim blockTable As acDbServ.BlockTable
                    For Each blockId As acDbServ.ObjectId In foundBlocks
                        blockTable = Nothing
                        If blockId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.BlockTable)).Name Then
                            blockTable = DirectCast(blockId.GetObject(acDbServ.OpenMode.ForWrite, False), acDbServ.BlockTable)
                            blockTable.Erase()
                        ElseIf blockId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.BlockTableRecord)).Name Then
                            Dim block As acDbServ.BlockTableRecord = TryCast(blockId.GetObject(acDbServ.OpenMode.ForWrite, False), acDbServ.BlockTableRecord)
                            If block IsNot Nothing Then
                                block.Erase()
                            End If

                            block = Nothing
                        Else
                            Continue For
                        End If
                    Next
                    tr.Commit()
                End Using
            End If

        End Sub


#Region "DatabaseServices support functions"


        ''' <summary>
        ''' Collects the ids of the drawing's live objects whose class is cls or derives from it. When
        ''' nothing matches, an empty collection comes back, never Nothing.
        ''' </summary>
        Public Shared Function GetObjectsOfType(ByRef acDatabase As acDbServ.Database, ByVal cls As RXClass) As acDbServ.ObjectIdCollection
            Dim ids As New acDbServ.ObjectIdCollection()
            Dim id As acDbServ.ObjectId
            ' Every handle the drawing has handed out is tried, so no table or dictionary is missed.
            For nHandle As Long = 1 To acDatabase.Handseed.Value - 1
                If acDatabase.TryGetObjectId(New acDbServ.Handle(nHandle), id) AndAlso Not id.IsErased AndAlso id.ObjectClass.IsDerivedFrom(cls) Then
                    ids.Add(id)
                End If
            Next

            Return ids
        End Function

        ''' <summary>
        ''' Erases layers that no live entity sits on, except the current layer and the layer named
        ''' exactly "0". Entity ids are gathered once, and each layer is then judged in its own
        ''' read-only transaction. Queued layers are passed one at a time to PurgeSingleLayer, which
        ''' checks use again before it erases.
        ''' </summary>
        Private Shared Sub PurgeLayers(ByRef acDatabase As acDbServ.Database)

            Dim entCount As Integer = 0
            Dim foundLayers As New List(Of acDbServ.ObjectId)()
            Dim layerZeroName As String = "0"

            Dim layerIds As acDbServ.ObjectIdCollection = GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.LayerTableRecord)))
            ' The entities of every block record, layouts and block definitions alike, are read
            ' once and checked for each layer.
            Dim entIds As New acDbServ.ObjectIdCollection()
            Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                AllEntityIds(entIds, acDatabase, tr)
                tr.Commit()
            End Using
            For Each layerId As acDbServ.ObjectId In layerIds
                ' Each Continue For inside this Using leaves without Commit, so the transaction is
                ' disposed uncommitted and aborted. It only read objects, so nothing is lost.
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim layerTableRecord As acDbServ.LayerTableRecord = DirectCast(tr.GetObject(layerId, acDbServ.OpenMode.ForRead, False), acDbServ.LayerTableRecord)

                    If layerId = acDatabase.Clayer Then

                        ' The current layer can never be deleted

                        Continue For
                    End If

                    If layerTableRecord.Name = layerZeroName Then

                        ' Never delete layer 0

                        Continue For
                    End If

                    ' A layer counts as used as soon as one entity of any block record, layouts and
                    ' block definitions alike, sits on it.
                    entCount = 0
                    If entIds.Count > 0 Then
                        For Each entId As acDbServ.ObjectId In entIds
                            Dim ent As acDbServ.Entity = DirectCast(tr.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Entity)
                            ' String.Compare here is case-sensitive, so only an exact name match
                            ' counts as use; the first matching entity ends the search.
                            If String.Compare(ent.Layer, layerTableRecord.Name) = 0 Then
                                entCount += 1
                                Exit For
                            End If
                        Next
                        If entCount > 0 Then
                            tr.Commit()
                            Continue For
                        End If
                    End If
                    ' Also reached when the drawing holds no entities. In an empty drawing, every
                    ' layer except the current one and 0 is queued.
                    foundLayers.Add(layerId)
                    tr.Commit()
                End Using
            Next

            If foundLayers.Count > 0 Then
                ' PurgeSingleLayer starts its own transaction for each layer while this one is
                ' open, so those transactions are nested in it. Their work lands in the database
                ' only when this outer transaction commits after the loop.
                Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim layerTable As acDbServ.LayerTable = DirectCast(tr.GetObject(acDatabase.LayerTableId, acDbServ.OpenMode.ForRead, False), acDbServ.LayerTable)
                    layerTable.UpgradeOpen()
                    For Each layerId As acDbServ.ObjectId In foundLayers
                        Dim layerTableRecord As acDbServ.LayerTableRecord = DirectCast(tr.GetObject(layerId, acDbServ.OpenMode.ForRead, True), acDbServ.LayerTableRecord)
                        PurgeSingleLayer(acDatabase, layerId)
                    Next
                    tr.Commit()
                End Using
            End If

        End Sub

        ''' <summary>
        ''' Re-checks one layer and erases it. The whole entity set is gathered again on every call,
        ''' so purging many layers repeats a full scan per layer. nCalls is a Static local in a
        ''' Shared method, so it is kept for the life of the process across all databases and
        ''' documents.
        ''' </summary>
        Private Shared Sub PurgeSingleLayer(ByRef acDatabase As acDbServ.Database, ByVal layerID As acDbServ.ObjectId)
            Static nCalls As Integer

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim pLayerTableRecord As acDbServ.LayerTableRecord = DirectCast(acTrans.GetObject(layerID, acDbServ.OpenMode.ForWrite, False, False), acDbServ.LayerTableRecord)
                Dim pTestTableRecord As acDbServ.LayerTableRecord = DirectCast(acTrans.GetObject(layerID, acDbServ.OpenMode.ForWrite, False, False), acDbServ.LayerTableRecord)

                If pLayerTableRecord IsNot Nothing Then
                    Dim layerEntCount As Integer = 0

                    Dim entIds As New acDbServ.ObjectIdCollection()
                    AllEntityIds(entIds, acDatabase, acTrans)
                    If entIds.Count > 0 Then
                        For Each entId As acDbServ.ObjectId In entIds
                            Dim ent As acDbServ.Entity = DirectCast(acTrans.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Entity)

                            If ent IsNot Nothing AndAlso String.Compare(pLayerTableRecord.Name, ent.Layer) = 0 Then
                                layerEntCount += 1
                                Exit For
                            End If
                        Next
                    End If

                    ' The Return inside the Using commits first. It also skips the nCalls
                    ' increment at the end, so only calls that reach the end are counted.
                    If layerEntCount > 0 Then
                        acTrans.Commit()
                        Return
                    End If

                    ' found that the object seems invalid, the name is correct but upon checking in the UI
                    ' it says it isn't used, once we set this as writeable it deletes just fine. Assuming
                    ' that the process is to look for the layer and fix the reference, but this requires an
                    ' object to be writeable at the beginning.

                    If Not pTestTableRecord.IsWriteEnabled Then
                        pTestTableRecord.UpgradeOpen()
                    End If

                    If Not pLayerTableRecord.IsWriteEnabled Then
                        pLayerTableRecord.UpgradeOpen()
                    Else
                        pLayerTableRecord.DowngradeOpen()
                    End If

                    ' The erase runs when no entity was found and either ReferenceCount is
                    ' negative or fewer than 20 counted calls have happened. Example: once 20
                    ' counted calls have been made, a layer with ReferenceCount 0 and no entities
                    ' stays in place. The same layer on a first call is erased.
                    If ((pLayerTableRecord.ReferenceCount < 0) OrElse (nCalls < 20)) AndAlso layerEntCount < 1 Then
                        If Not pLayerTableRecord.IsWriteEnabled Then
                            pLayerTableRecord.UpgradeOpen()
                        End If
                        pLayerTableRecord.Erase(True)
                    End If
                End If
                acTrans.Commit()
            End Using
            nCalls += 1
        End Sub

        ''' <summary>
        ''' Candidate records from the first transaction are kept as objects, and only their Id is
        ''' read later. Each one is reopened for write in its own transaction. A failed erase aborts
        ''' just that transaction and calls Debug.Fail, which shows an assertion only in debug
        ''' builds, and the loop moves on to the next linetype.
        ''' </summary>
        Private Shared Sub PurgeLinetypes(ByRef acDatabase As acDbServ.Database)

            Dim foundLinetypes As New List(Of acDbServ.LinetypeTableRecord)()

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each objId As acDbServ.ObjectId In GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.LinetypeTableRecord)))
                    Dim pLinetypeTableRecord As acDbServ.LinetypeTableRecord = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.LinetypeTableRecord)

                    ' These three names are kept by exact, case-sensitive match, and linetypes still
                    ' referenced are kept too.
                    If pLinetypeTableRecord.Name = "ByLayer" OrElse pLinetypeTableRecord.Name = "ByBlock" OrElse pLinetypeTableRecord.Name = "Continuous" OrElse pLinetypeTableRecord.ReferenceCount > 0 Then
                        Continue For
                    End If
                    foundLinetypes.Add(pLinetypeTableRecord)
                Next
                acTrans.Commit()
            End Using

            For Each linetype As acDbServ.LinetypeTableRecord In foundLinetypes
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim pLinetypeTable As acDbServ.LinetypeTable = TryCast(acTrans.GetObject(acDatabase.LinetypeTableId, acDbServ.OpenMode.ForWrite, False), acDbServ.LinetypeTable)
                    Dim pLinetypeTableRecord As acDbServ.LinetypeTableRecord = TryCast(acTrans.GetObject(linetype.Id, acDbServ.OpenMode.ForWrite, False), acDbServ.LinetypeTableRecord)

                    Try
                        pLinetypeTableRecord.Erase(True)
                        acTrans.Commit()
                    Catch
                        Debug.Fail("Error purging Linetype " + pLinetypeTableRecord.Name)
                        acTrans.Abort()
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Erases each queued dimension style in its own transaction. A failure aborts that
        ''' transaction and shows a modal MessageBox with the style name, then continues with the
        ''' next style; the purge waits until the message is dismissed.
        ''' </summary>
        Private Shared Sub PurgeDimStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundDimstyles As New List(Of acDbServ.ObjectId)()

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each objId As acDbServ.ObjectId In GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.DimStyleTableRecord)))
                    ' The current dimension style and styles still referenced are never queued.
                    If objId = acDatabase.Dimstyle Then
                        Continue For
                    End If
                    Dim pDimStyleTableRecord As acDbServ.DimStyleTableRecord = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.DimStyleTableRecord)
                    If pDimStyleTableRecord.ReferenceCount <= 0 Then
                        foundDimstyles.Add(pDimStyleTableRecord.Id)
                    End If
                Next
                acTrans.Commit()
            End Using

            For Each objId As acDbServ.ObjectId In foundDimstyles
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim pDimStyleTable As acDbServ.DimStyleTable = TryCast(acTrans.GetObject(acDatabase.DimStyleTableId, acDbServ.OpenMode.ForWrite, False), acDbServ.DimStyleTable)
                    Dim pDimStyleTableRecord As acDbServ.DimStyleTableRecord = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.DimStyleTableRecord)

                    Try
                        pDimStyleTableRecord.Erase(True)
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Error purging DimStyle " + pDimStyleTableRecord.Name)
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Each dictionary entry is opened as an Xrecord whose third data value (index 2) is taken
        ''' as a linetype record id, and ids that open are gathered in foundLineStyle. An Xrecord
        ''' with fewer than three values throws IndexOutOfRangeException, and a value that is not a
        ''' linetype record makes DirectCast throw. On an empty dictionary the Return leaves through
        ''' both Using blocks without a commit.
        ''' </summary>
        Private Shared Sub PurgeDgnLineStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundLineStyle As New List(Of acDbServ.ObjectId)()

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Using lineStylesDict As acDbServ.DBDictionary = TryCast(acTrans.GetObject(acDatabase.DgnLineStyleDictionaryId, acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)
                    ' Do not purge if no DgnLineStyles exist
                    If lineStylesDict.Count = 0 Then
                        Return
                    End If

                    For Each entry As acDbServ.DBDictionaryEntry In lineStylesDict
                        Dim xRec As acDbServ.Xrecord = TryCast(acTrans.GetObject(entry.Value, acDbServ.OpenMode.ForRead, False), acDbServ.Xrecord)
                        Dim styleId As acDbServ.ObjectId = xRec.Data.AsArray()(2).Value

                        ' Check the entities' lineStyleIds is this style
                        Dim style As acDbServ.LinetypeTableRecord = DirectCast(styleId.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.LinetypeTableRecord)

                        If style IsNot Nothing Then
                            foundLineStyle.Add(style.Id)
                        End If
                    Next
                End Using

                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Queues materials found by handle with ReferenceCount of 0 or less, then erases each in
        ''' its own transaction. A failure aborts only that transaction and shows the id text in a
        ''' modal MessageBox before the next material is tried.
        ''' </summary>
        Private Shared Sub PurgeMaterials(ByRef acDatabase As acDbServ.Database)

            Dim foundMaterial As New List(Of acDbServ.ObjectId)()
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each objId As acDbServ.ObjectId In GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.Material)))
                    Dim pMaterial As acDbServ.Material = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Material)
                    If pMaterial.ReferenceCount <= 0 Then
                        foundMaterial.Add(pMaterial.Id)
                    End If
                Next

                acTrans.Commit()
            End Using

            For Each materialId As acDbServ.ObjectId In foundMaterial
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Try
                        Dim pMaterial As acDbServ.Material = TryCast(acTrans.GetObject(materialId, acDbServ.OpenMode.ForWrite, False), acDbServ.Material)
                        pMaterial.Erase()
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Error purging material " & materialId.ToString() & " ")
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Looks through every dictionary in the drawing, found by handle, and reads every entry as
        ''' an MLeaderStyle. In a dictionary holding other kinds of objects, the first such entry
        ''' makes DirectCast throw. The Catch asserts in debug builds and skips the rest of that
        ''' dictionary, while entries read before it stay queued. A style listed in more than one
        ''' dictionary is queued once per dictionary.
        ''' </summary>
        Private Shared Sub PurgeMultileaderStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundMultiLeaderStyle As New List(Of acDbServ.ObjectId)()
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each mlObjId As acDbServ.ObjectId In GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.DBDictionary)))
                    Dim mlDict As acDbServ.DBDictionary = DirectCast(mlObjId.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)
                    Try
                        For Each entry As acDbServ.DBDictionaryEntry In mlDict
                            Dim leaderStyle As acDbServ.MLeaderStyle = DirectCast(entry.Value.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.MLeaderStyle)
                            ' The current style and styles still referenced are never queued.
                            If leaderStyle.Id <> acDatabase.MLeaderstyle AndAlso leaderStyle.ReferenceCount <= 0 Then
                                foundMultiLeaderStyle.Add(leaderStyle.Id)
                            End If
                        Next
                    Catch
                        Debug.Assert(False)
                    End Try
                Next
                acTrans.Commit()
            End Using

            ' Each style is erased in its own transaction; a failure aborts only that transaction
            ' and shows the id in a modal message.
            For Each objId As acDbServ.ObjectId In foundMultiLeaderStyle
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Try
                        Dim pMultiLeaderStyle As acDbServ.MLeaderStyle = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.MLeaderStyle)
                        pMultiLeaderStyle.Erase(True)
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Failed to purge Mleader Style " + objId.ToString())
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' The style dictionary is opened with ObjectId.GetObject, which works in the top
        ''' transaction, acTrans. Entries are compared by id against CmlstyleID, the current
        ''' multiline style.
        ''' </summary>
        Private Shared Sub PurgeMlineStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundMlineStyles As New List(Of acDbServ.ObjectId)()
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each entry As acDbServ.DBDictionaryEntry In DirectCast(acDatabase.MLStyleDictionaryId.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)
                    Dim mlStyle As acDbServ.MlineStyle = DirectCast(entry.Value.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.MlineStyle)
                    ' The current style and styles still referenced are never queued.
                    If entry.Value <> acDatabase.CmlstyleID AndAlso mlStyle.ReferenceCount <= 0 Then
                        foundMlineStyles.Add(entry.Value)
                    End If
                Next
                acTrans.Commit()
            End Using

            Dim pMLineStyle As acDbServ.MlineStyle
            For Each objId As acDbServ.ObjectId In foundMlineStyles
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    ' Opening for write sits outside the Try, so a failure to open ends the method
                    ' with the exception instead of showing the message.
                    pMLineStyle = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.MlineStyle)
                    Try
                        pMLineStyle.Erase(True)
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Failed to purge Table record " + pMLineStyle.Name)
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Same two-phase pattern as the other style purges, over the table style dictionary:
        ''' read-only queuing, then one transaction per erase, with a modal message on failure.
        ''' </summary>
        Private Shared Sub PurgeTableStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundStyles As New List(Of acDbServ.ObjectId)()

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim tableStyleDict As acDbServ.DBDictionary = TryCast(acTrans.GetObject(acDatabase.TableStyleDictionaryId, acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)
                For Each entry As acDbServ.DBDictionaryEntry In tableStyleDict
                    Dim tableStyle As acDbServ.TableStyle = TryCast(acTrans.GetObject(entry.Value, acDbServ.OpenMode.ForRead, False), acDbServ.TableStyle)
                    ' The current style and styles still referenced are never queued.
                    If tableStyle.Id <> acDatabase.Tablestyle AndAlso tableStyle.ReferenceCount <= 0 Then
                        foundStyles.Add(tableStyle.Id)
                    End If
                Next
                acTrans.Commit()
            End Using

            For Each objId As acDbServ.ObjectId In foundStyles
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Try
                        Dim tableStyle As acDbServ.TableStyle = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.TableStyle)
                        tableStyle.Erase()
                        acTrans.Commit()

                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Error Purging Table style " + objId.ToString)
                    End Try
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Records are found by handle rather than through the text style table. Shape-file records
        ''' are text style records too, so they pass through this same test.
        ''' </summary>
        Private Shared Sub PurgeTextStyles(ByRef acDatabase As acDbServ.Database)

            Dim foundTextStyles As New List(Of acDbServ.ObjectId)()
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                For Each objId As acDbServ.ObjectId In GetObjectsOfType(acDatabase, RXObject.GetClass(GetType(acDbServ.TextStyleTableRecord)))
                    ' The current text style and styles still referenced are never queued.
                    If objId = acDatabase.Textstyle Then
                        Continue For
                    End If
                    Dim pTextStyle As acDbServ.TextStyleTableRecord = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.TextStyleTableRecord)
                    If pTextStyle.ReferenceCount <= 0 Then
                        foundTextStyles.Add(pTextStyle.Id)
                    End If
                Next
                acTrans.Commit()
            End Using

            Dim pTextStyleTable As acDbServ.TextStyleTable
            Dim pTextStyleTableRecord As acDbServ.TextStyleTableRecord
            For Each objId As acDbServ.ObjectId In foundTextStyles
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    ' Each erase runs in its own transaction, with the text style table opened for
                    ' write as well. A failure aborts that transaction and shows the record name
                    ' in a modal message.
                    pTextStyleTableRecord = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.TextStyleTableRecord)
                    pTextStyleTable = TryCast(acTrans.GetObject(acDatabase.TextStyleTableId, acDbServ.OpenMode.ForWrite, False), acDbServ.TextStyleTable)
                    Try
                        pTextStyleTableRecord.Erase(True)
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                        MessageBox.Show("Failed to purge textstlye" + pTextStyleTableRecord.Name)
                    End Try
                End Using
            Next
        End Sub

        Private Shared Sub PurgeVisualStyles(ByRef acDatabase As acDbServ.Database)
        End Sub

        Private Shared Sub PurgeSectionViewStyles(ByRef acDatabase As acDbServ.Database)
        End Sub

        Private Shared Sub PurgeDetailViewStyles(ByRef acDatabase As acDbServ.Database)
        End Sub

        ''' <summary>
        ''' Queues groups whose NumEntities is 0 and erases them all in one transaction. The outer
        ''' Try swallows any exception in the erase phase. The Using then disposes the transaction
        ''' uncommitted, so in that case none of the queued groups is erased.
        ''' </summary>
        Private Shared Sub PurgeGroups(ByRef acDatabase As acDbServ.Database)

            Dim foundGroups As New List(Of acDbServ.ObjectId)()

            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim groupDict As acDbServ.DBDictionary = DirectCast(acDatabase.GroupDictionaryId.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)

                If groupDict IsNot Nothing Then
                    For Each dictionaryEntry As acDbServ.DBDictionaryEntry In groupDict
                        Dim group As acDbServ.Group = DirectCast(dictionaryEntry.Value.GetObject(acDbServ.OpenMode.ForRead, True), acDbServ.Group)

                        If group IsNot Nothing AndAlso group.NumEntities = 0 Then
                            foundGroups.Add(group.Id)
                        End If
                    Next
                End If

                acTrans.Commit()
            End Using

            Try
                Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim group As acDbServ.Group
                    For Each objId As acDbServ.ObjectId In foundGroups
                        group = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.Group)
                        group.Erase()
                    Next
                    acTrans.Commit()
                End Using

            Catch
                ' Do nothing
            End Try
        End Sub

        Private Shared Sub PurgeAnnotativeScales(ByRef acDatabase As acDbServ.Database)
        End Sub

#End Region

        ''' <summary>
        ''' Works on the active document's editor selection, not on acDatabase. When SelectAll does
        ''' not return OK, for example when nothing can be selected, the transaction commits with no
        ''' change. MText whose text is empty or only white space, such as "" or "   ", is erased;
        ''' other entity types, including single-line text, are left alone.
        ''' </summary>
        Private Shared Sub PurgeEmptyMtext(ByRef acDatabase As acDbServ.Database)
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim objId As acDbServ.ObjectId
                Dim sset = acApp.DocumentManager.MdiActiveDocument.Editor.SelectAll()
                If sset.Status = acEdit.PromptStatus.OK Then
                    Dim entIds As acDbServ.ObjectId() = sset.Value.GetObjectIds()
                    For Each entId As acDbServ.ObjectId In entIds
                        Dim ent As acDbServ.Entity = DirectCast(acTrans.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Entity)
                        If ent Is Nothing Then
                            Continue For
                        End If
                        Dim mText = TryCast(ent, acDbServ.MText)
                        If mText Is Nothing Then
                            Continue For
                        End If

                        If String.IsNullOrWhiteSpace(mText.Text) Then
                            objId = mText.ObjectId
                            If objId <> acDbServ.ObjectId.Null Then
                                acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite).Erase(True)
                            End If
                        End If
                    Next
                End If
                acTrans.Commit()
            End Using
        End Sub

        Private Shared Sub PurgeShapes(ByRef acDatabase As acDbServ.Database)
            ' shape = TextStyleTableRecord
            PurgeTextStyles(acDatabase)
        End Sub

        Private Shared Sub PurgePageSetups(ByRef acDatabase As acDbServ.Database)
            ' When the plot settings dictionary id does not open as a DBDictionary, TryCast gives
            ' Nothing. The Return then leaves through both Using blocks, ending the transaction
            ' without a commit. Otherwise each entry is opened for read as PlotSettings, and an
            ' entry of another type makes DirectCast throw.
            Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Using plotSettingsDict As acDbServ.DBDictionary = TryCast(tr.GetObject(acDatabase.PlotSettingsDictionaryId, acDbServ.OpenMode.ForRead, False), acDbServ.DBDictionary)
                    ' Do not purge if no Page Setup record exists
                    If plotSettingsDict Is Nothing Then
                        Return
                    End If

                    For Each entry As acDbServ.DBDictionaryEntry In plotSettingsDict
                        Dim pageSetup As acDbServ.PlotSettings = DirectCast(entry.Value.GetObject(acDbServ.OpenMode.ForRead, False), acDbServ.PlotSettings)
                    Next
                End Using

                tr.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Works in three steps inside one outer transaction. It collects the block definitions
        ''' that are external references, erases the block references to them found through the
        ''' active editor's SelectAll, then erases the definitions. The erase steps run in nested
        ''' transactions, so their changes reach the database only when the outer transaction
        ''' commits at the end. An exception anywhere before that undoes both steps.
        ''' </summary>
        Private Shared Sub PurgeExternalReference(ByRef acDatabase As acDbServ.Database)
            Using tr As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim foundXrefs As New List(Of acDbServ.ObjectId)()

                Dim blockTable As acDbServ.BlockTable = DirectCast(tr.GetObject(acDatabase.BlockTableId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTable)
                For Each blockId As acDbServ.ObjectId In blockTable
                    If Not blockId.IsValid OrElse blockId.IsErased OrElse blockId.IsEffectivelyErased Then
                        Continue For
                    End If

                    Dim blockTableRecord As acDbServ.BlockTableRecord = DirectCast(tr.GetObject(blockId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTableRecord)
                    If blockTableRecord IsNot Nothing AndAlso blockTableRecord.IsExternalReference Then
                        foundXrefs.Add(blockTableRecord.Id)
                    End If
                Next

                'find all BlockReferences referring to this XRef
                Dim toDeleteEntIds As List(Of acDbServ.ObjectId) = Nothing
                If foundXrefs.Count > 0 Then

                    Dim sset = acApp.DocumentManager.MdiActiveDocument.Editor.SelectAll()
                    If sset.Status = acEdit.PromptStatus.OK Then

                        Dim entIds As acDbServ.ObjectId() = sset.Value.GetObjectIds()
                        For Each entId As acDbServ.ObjectId In entIds
                            Dim blockReference As acDbServ.BlockReference
                            ' compare the references with foundXrefs
                            For Each objId As acDbServ.ObjectId In foundXrefs
                                blockReference = TryCast(tr.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockReference)
                                If blockReference IsNot Nothing AndAlso blockReference.BlockTableRecord = objId Then
                                    If toDeleteEntIds Is Nothing Then
                                        toDeleteEntIds = New List(Of acDbServ.ObjectId)()
                                    End If
                                    toDeleteEntIds.Add(entId)
                                End If
                            Next
                        Next
                        If toDeleteEntIds IsNot Nothing AndAlso toDeleteEntIds.Count > 0 Then ' erase em

                            Using trErase As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                                Dim ent As acDbServ.Entity
                                For i As Integer = 0 To toDeleteEntIds.Count - 1
                                    ent = DirectCast(trErase.GetObject(toDeleteEntIds(i), acDbServ.OpenMode.ForWrite, False), acDbServ.Entity)
                                    If ent IsNot Nothing Then
                                        ent.Erase()
                                    End If
                                Next
                                trErase.Commit()
                            End Using
                        End If
                    End If
                End If

                ' Runs even when SelectAll found nothing, so the definitions are erased whether or
                ' not their references were. Queued ids are block table records, matched by class
                ' name and opened through ObjectId.GetObject, which uses the top transaction,
                ' trPurge.
                Using trPurge As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                    Dim table As acDbServ.BlockTable
                    Dim record As acDbServ.BlockTableRecord
                    For Each objId As acDbServ.ObjectId In foundXrefs
                        table = Nothing
                        If objId.ObjectClass.Name = RXObject.GetClass(GetType(acDbServ.BlockTable)).Name Then
                            table = DirectCast(objId.GetObject(acDbServ.OpenMode.ForWrite, False), acDbServ.BlockTable)
                            table.Erase()
                        ElseIf objId.ObjectClass.Name = RXObject.GetClass(GetType(acDbServ.BlockTableRecord)).Name Then
                            record = DirectCast(objId.GetObject(acDbServ.OpenMode.ForWrite, False), acDbServ.BlockTableRecord)
                            If record IsNot Nothing Then
                                record.Erase()
                            End If
                            record = Nothing
                        Else
                            Continue For
                        End If
                    Next
                    trPurge.Commit()
                End Using
                tr.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Gathers PdfReference objects by handle and skips those reported in use. Each remaining
        ''' id is mapped to the name from ComputeFullFilePath, and the map is filtered against each
        ''' invalid file-name character. The surviving ids go to PurgeObjectsWithMessage.
        ''' GetObjectsOfType never returns Nothing, so the If below always runs.
        ''' </summary>
        Private Shared Sub PurgePdfReference(ByRef acDatabase As acDbServ.Database)
            'find all Pdf references under Dictionary
            Dim allPdfs As acDbServ.ObjectIdCollection = GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.PdfReference)))
            Dim pdfIds As New acDbServ.ObjectIdCollection()

            ' find all objects FilePath
            If allPdfs IsNot Nothing Then
                Dim fileMap As New Dictionary(Of acDbServ.ObjectId, String)()
                For Each objId As acDbServ.ObjectId In allPdfs
                    Dim inUse As Boolean = False
                    Dim fileName As String = ComputeFullFilePath(objId, inUse)

                    If inUse Then
                        Continue For
                    End If
                    ' Dictionary.Add throws on a repeated key, but GetObjectsOfType lists each
                    ' handle once, so every id arrives only once.
                    fileMap.Add(objId, fileName)
                Next

                ' comparison and match
                Dim shortenedPath As String
                ' Path.GetInvalidFileNameChars yields Char values, read here as Object.
                ' AscW(pChar).ToString() is the decimal code as text, so for '<' the search text
                ' is "60", not the character itself.
                For Each pChar As Object In Path.GetInvalidFileNameChars()
                    For Each keyValue As KeyValuePair(Of acDbServ.ObjectId, String) In fileMap
                        shortenedPath = keyValue.Value.Replace(AscW(pChar).ToString(), " ")
                        If shortenedPath.Contains(shortenedPath) Then
                            Continue For
                        End If
                        pdfIds.Add(keyValue.Key)
                    Next
                Next
            End If
            PurgeObjectsWithMessage(pdfIds, "pdf(s)")
        End Sub

        ''' <summary>
        ''' Same steps as PurgePdfReference, over UnderlayDefinition objects and every class derived
        ''' from it, since GetObjectsOfType also matches derived classes.
        ''' </summary>
        Private Shared Sub PurgeDgnReference(ByRef acDatabase As acDbServ.Database)
            'find all Dgn references under Dictionary
            Dim allDgns As acDbServ.ObjectIdCollection = GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.UnderlayDefinition)))
            Dim dgnIds As New acDbServ.ObjectIdCollection()

            ' find all objects FilePath
            If allDgns IsNot Nothing Then
                Dim fileMap As New Dictionary(Of acDbServ.ObjectId, String)()
                For Each objId As acDbServ.ObjectId In allDgns
                    Dim inUse As Boolean = False
                    Dim fileName As String = ComputeFullFilePath(objId, inUse)

                    If inUse Then
                        Continue For
                    End If
                    fileMap.Add(objId, fileName)
                Next

                ' comparison and match
                For Each pChar As Object In Path.GetInvalidFileNameChars()
                    For Each keyValue As KeyValuePair(Of acDbServ.ObjectId, String) In fileMap
                        Dim shortenedPath As String = keyValue.Value.Replace(AscW(pChar).ToString(), " ")
                        If shortenedPath.Contains(shortenedPath) Then
                            Continue For
                        End If
                        dgnIds.Add(keyValue.Key)
                    Next
                Next
            End If
            PurgeObjectsWithMessage(dgnIds, "Dgn(s)")
        End Sub

        ''' <summary>
        ''' Same steps as PurgePdfReference, over raster image definitions.
        ''' </summary>
        Private Shared Sub PurgeRasterImage(ByRef acDatabase As acDbServ.Database)
            'find all RasterImage references under Dictionary
            Dim allRasters As acDbServ.ObjectIdCollection = GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.RasterImageDef)))
            Dim imageIds As New acDbServ.ObjectIdCollection()

            ' find all objects FilePath
            If allRasters IsNot Nothing Then
                Dim fileMap As New Dictionary(Of acDbServ.ObjectId, String)()
                For Each objId As acDbServ.ObjectId In allRasters
                    Dim inUse As Boolean = False
                    Dim fileName As String = ComputeFullFilePath(objId, inUse)

                    If inUse Then
                        Continue For
                    End If
                    fileMap.Add(objId, fileName)
                Next

                ' comparison and match
                For Each pChar As Object In Path.GetInvalidFileNameChars()
                    For Each keyValue As KeyValuePair(Of acDbServ.ObjectId, String) In fileMap
                        Dim shortenedPath As String = keyValue.Value.Replace(AscW(pChar).ToString(), " ")
                        If shortenedPath.Contains(shortenedPath) Then
                            Continue For
                        End If
                        imageIds.Add(keyValue.Key)
                    Next
                Next
            End If
            PurgeObjectsWithMessage(imageIds, "image(s)")
        End Sub

        ''' <summary>
        ''' Same steps as PurgePdfReference, over DWF definitions.
        ''' </summary>
        Private Shared Sub PurgeDwfReference(ByRef acDatabase As acDbServ.Database)
            'find all DWF references under Dictionary
            Dim allDwfs As acDbServ.ObjectIdCollection = GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.DwfDefinition)))
            Dim dwfIds As New acDbServ.ObjectIdCollection()

            ' find all objects FilePath
            If allDwfs IsNot Nothing Then
                Dim fileMap As New Dictionary(Of acDbServ.ObjectId, String)()
                For Each objId As acDbServ.ObjectId In allDwfs
                    Dim inUse As Boolean = False
                    Dim fileName As String = ComputeFullFilePath(objId, inUse)

                    If inUse Then
                        Continue For
                    End If

                    fileMap.Add(objId, fileName)
                Next

                'comparison and match
                For Each pChar As Object In Path.GetInvalidFileNameChars()
                    For Each keyValue As KeyValuePair(Of acDbServ.ObjectId, String) In fileMap
                        Dim shortenedPath As String = keyValue.Value.Replace(AscW(pChar).ToString(), " ")
                        If shortenedPath.Contains(shortenedPath) Then
                            Continue For
                        End If
                        dwfIds.Add(keyValue.Key)
                    Next
                Next
            End If
            PurgeObjectsWithMessage(dwfIds, "dwf(s)")
        End Sub

        ''' <summary>
        ''' Returns the SourceFileName of an underlay, raster image, DWF or PDF definition, or ""
        ''' for an invalid id. Class names are compared for equality, so an object whose class only
        ''' derives from one of the four gets no branch and yields "". Each branch reads in its own
        ''' transaction started from the id's own database, nested in any transaction already open
        ''' there.
        ''' </summary>
        Private Shared Function ComputeFullFilePath(ByVal objId As acDbServ.ObjectId, ByRef inUse As Boolean) As String
            inUse = False
            If Not objId.IsValid Then
                Return ""
            End If
            Dim fileName As String = ""
            If objId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.UnderlayDefinition)).Name Then
                Using acTrans As acDbServ.Transaction = objId.Database.TransactionManager.StartTransaction()
                    Dim underlayDef As acDbServ.UnderlayDefinition = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.UnderlayDefinition)
                    If underlayDef IsNot Nothing Then
                        fileName = (underlayDef.SourceFileName)
                        inUse = False
                    End If
                    acTrans.Commit()
                End Using
            ElseIf objId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.RasterImageDef)).Name Then
                Using acTrans As acDbServ.Transaction = objId.Database.TransactionManager.StartTransaction()
                    Dim rasterImageDef As acDbServ.RasterImageDef = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.RasterImageDef)
                    If rasterImageDef IsNot Nothing Then
                        fileName = (rasterImageDef.SourceFileName)
                        inUse = False
                    End If
                    acTrans.Commit()
                End Using
            ElseIf objId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.DwfDefinition)).Name Then
                Using acTrans As acDbServ.Transaction = objId.Database.TransactionManager.StartTransaction()
                    Dim dwfDef As acDbServ.DwfDefinition = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.DwfDefinition)
                    If dwfDef IsNot Nothing Then
                        fileName = (dwfDef.SourceFileName)
                        inUse = False
                    End If
                    acTrans.Commit()
                End Using
            ElseIf objId.ObjectClass.Name = RXClass.GetClass(GetType(acDbServ.PdfDefinition)).Name Then
                Using acTrans As acDbServ.Transaction = objId.Database.TransactionManager.StartTransaction()
                    Dim pdfDef As acDbServ.PdfDefinition = DirectCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.PdfDefinition)
                    If pdfDef IsNot Nothing Then
                        fileName = (pdfDef.SourceFileName)
                        inUse = False
                    End If
                    acTrans.Commit()
                End Using
            End If
            Return fileName
        End Function

        ''' <summary>
        ''' Erases the given objects in one transaction on the active document's database. First it
        ''' takes out the DGN line style ids when toPurgeName names a PurgeItem, and takes out the
        ''' named objects dictionary id. Any exception in that filtering phase is replaced by a
        ''' plain Exception with a fixed message, so the original error and its type are lost.
        ''' </summary>
        Private Shared Sub PurgeObjectsWithMessage(ByVal objIds As acDbServ.ObjectIdCollection, ByVal toPurgeName As String)
            Dim parsedItem As PurgeItem = PurgeItem.DgnLineStyles
            Dim lineStyleblockIds As New List(Of acDbServ.ObjectId)()

            Try
                ' The line-style filter runs only when toPurgeName parses as a PurgeItem name or
                ' number. The texts "pdf(s)", "Dgn(s)", "image(s)" and "dwf(s)" contain
                ' parentheses and do not parse, so those callers skip it. parsedItem only
                ' receives the parse result.
                If [Enum].TryParse(toPurgeName, parsedItem) Then
                    Using acTrans As acDbServ.Transaction = acApp.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                        Dim namedObjectsDict As acDbServ.DBDictionary = TryCast(acApp.DocumentManager.MdiActiveDocument.Database.NamedObjectsDictionaryId.GetObject(acDbServ.OpenMode.ForWrite, False), acDbServ.DBDictionary)
                        If namedObjectsDict IsNot Nothing Then
                            ' GetAt throws when the key "ACAD_DGNLINESTYLECOMP" is absent, which
                            ' ends in the fixed-message exception below. Ids stored in that
                            ' Xrecord under DXF code 340 (hard pointer) are collected and removed
                            ' from objIds. For example, toPurgeName "DgnLineStyles" or "32" parses
                            ' and reaches this lookup.
                            Dim xRecord As acDbServ.Xrecord = TryCast(acTrans.GetObject(namedObjectsDict.GetAt("ACAD_DGNLINESTYLECOMP"), acDbServ.OpenMode.ForWrite, False), acDbServ.Xrecord)
                            Dim resultBuffer As acDbServ.ResultBuffer = xRecord.Data
                            If resultBuffer IsNot Nothing Then
                                For Each tv As acDbServ.TypedValue In resultBuffer
                                    If tv.TypeCode = CInt(acDbServ.DxfCode.HardPointerId) Then
                                        lineStyleblockIds.Add(DirectCast(tv.Value, acDbServ.ObjectId))
                                    End If
                                Next
                            End If
                        End If
                        acTrans.Commit()
                    End Using

                    If lineStyleblockIds IsNot Nothing Then
                        For Each lineStyleId As acDbServ.ObjectId In lineStyleblockIds
                            objIds.Remove(lineStyleId)
                        Next
                    End If
                End If

                Using tr As acDbServ.Transaction = acApp.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                    objIds.Remove(acApp.DocumentManager.MdiActiveDocument.Database.NamedObjectsDictionaryId)
                    tr.Commit()
                End Using
            Catch ex As Exception
                Throw New Exception("Fatal Error in PURGE routine")
            End Try


            ' Every remaining id is opened with DirectCast to Entity. An object that is not an
            ' entity makes the cast throw, and the transaction is then disposed uncommitted, so
            ' none of the batch is erased.
            If objIds.Count > 0 Then
                Using tr As acDbServ.Transaction = acApp.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                    Dim ent As acDbServ.Entity
                    Dim objId As acDbServ.ObjectId

                    For Each objId In objIds
                        ent = DirectCast(tr.GetObject(objId, acDbServ.OpenMode.ForWrite, False), acDbServ.Entity)
                        If ent IsNot Nothing Then
                            ent.Erase()
                        End If
                    Next
                    tr.Commit()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Erases curves in every block record whose GeometricExtents has equal minimum and maximum
        ''' points, all in one transaction. The outer Try swallows any exception, including one from
        ''' reading the extents. The transaction is then disposed uncommitted, so no erase from that
        ''' call remains.
        ''' </summary>
        Private Shared Sub EraseZeroExtentCurves(ByRef acDatabase As acDbServ.Database)
            Try
                Using tr = acDatabase.TransactionManager.StartTransaction
                    Dim blockTable As acDbServ.BlockTable = TryCast(tr.GetObject(acDatabase.BlockTableId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTable)
                    For Each blockId As acDbServ.ObjectId In blockTable
                        Dim blockRecord As acDbServ.BlockTableRecord = TryCast(tr.GetObject(blockId, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTableRecord)
                        For Each entId As acDbServ.ObjectId In blockRecord
                            Dim curve As acDbServ.Curve = TryCast(tr.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Curve)
                            If curve IsNot Nothing Then
                                If curve.GeometricExtents.MinPoint = curve.GeometricExtents.MaxPoint Then
                                    tr.GetObject(entId, acDbServ.OpenMode.ForWrite).Erase()
                                End If
                            End If
                        Next
                    Next
                    tr.Commit()
                End Using
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the active document's database.
        ''' </summary>
        Public Shared Sub ZeroLengthCurves()
            ZeroLengthCurves(acApp.DocumentManager.MdiActiveDocument.Database)
        End Sub

        ''' <summary>
        ''' Erases lines whose two ends coincide and polylines whose vertices collapse onto one
        ''' point.
        ''' </summary>
        Public Shared Sub ZeroLengthCurves(ByRef acDatabase As acDbServ.Database)
            ' One transaction covers every curve found by handle. An exception on any curve aborts
            ' it and undoes every erase made before it.
            Using acTrans As acDbServ.Transaction = acDatabase.TransactionManager.StartTransaction()
                Dim loopIds As New List(Of acDbServ.ObjectId)()
                Dim startRepeatCounts As New List(Of Integer)()
                Dim arcStartPts As New acGeom.Point3dCollection()
                Dim toDeletePts As New acGeom.Point3dCollection()

                Dim objId As acDbServ.ObjectId
                For Each objId In GetObjectsOfType(acDatabase, RXClass.GetClass(GetType(acDbServ.Curve)))
                    Dim startPt As acGeom.Point3d
                    Dim endPt As acGeom.Point3d

                    Dim pCurve As acDbServ.Curve = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Curve)

                    ' Lines are erased when their start and end points are equal as Point3d
                    ' values.
                    If TypeOf pCurve Is acDbServ.Line Then
                        Dim pLine As acDbServ.Line = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Line)
                        startPt = pLine.StartPoint
                        endPt = pLine.EndPoint
                        If startPt = endPt Then
                            acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite).Erase()
                        End If
                        Continue For

                    ElseIf TypeOf pCurve Is acDbServ.Arc Then
                        Dim pArc As acDbServ.Arc = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Arc)
                        startPt = pArc.StartPoint
                        endPt = pArc.EndPoint
                    ElseIf TypeOf pCurve Is acDbServ.Ellipse Then
                        Dim pEllipse As acDbServ.Ellipse = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Ellipse)
                        startPt = pEllipse.StartPoint
                        endPt = pEllipse.EndPoint
                    ElseIf TypeOf pCurve Is acDbServ.Spline Then
                        Dim pSpline As acDbServ.Spline = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Spline)
                        startPt = pSpline.StartPoint
                        endPt = pSpline.EndPoint
                        If startPt = endPt Then
                            acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite).Erase()
                        End If
                        Continue For

                    ElseIf TypeOf pCurve Is acDbServ.Polyline Then
                        Dim pPoly As acDbServ.Polyline = TryCast(acTrans.GetObject(objId, acDbServ.OpenMode.ForRead, False), acDbServ.Polyline)
                        toDeletePts.Clear()

                        For j As Integer = 0 To pPoly.NumberOfVertices - 1 ' Checking for Arc between vertexes
                            If pPoly.GetBulgeAt(j) = 0.0 Then
                                Continue For
                            End If
                            arcStartPts.Add(pPoly.GetPoint3dAt(j))
                        Next

                        ' toDeletePts gets the point of every pair of consecutive equal vertices;
                        ' vertices P, P, Q give one entry, P.
                        For j As Integer = 0 To pPoly.NumberOfVertices - 2
                            startPt = pPoly.GetPoint3dAt(j)
                            endPt = pPoly.GetPoint3dAt(j + 1)
                            If startPt = endPt Then
                                toDeletePts.Add(startPt)
                            End If
                        Next

                        ' A polyline with no vertices makes GetPoint3dAt(0) throw, which ends the
                        ' method and undoes the transaction.
                        startPt = pPoly.GetPoint3dAt(0)
                        endPt = pPoly.GetPoint3dAt(pPoly.NumberOfVertices - 1)

                        If startPt <> endPt Then
                            Continue For
                        End If

                        Dim startRepeats As Integer = 0

                        For j As Integer = toDeletePts.Count - 1 To 0 Step -1
                            If startPt <> toDeletePts(j) Then
                                Continue For
                            End If
                            toDeletePts.RemoveAt(j)
                            startRepeats = startRepeats + 1
                        Next

                        ' AndAlso binds tighter than OrElse, so this reads A OrElse (B AndAlso C).
                        ' Three vertices all at P give two equal pairs, so P is added twice, start
                        ' equals end and startRepeats = 2 = 3 - 1, and the polyline is erased. A
                        ' one-vertex polyline has no pairs, its start and end are the same vertex and
                        ' startRepeats = 0, so it is erased as well.
                        If pPoly.NumberOfVertices - 1 = startRepeats OrElse pPoly.NumberOfVertices = 1 AndAlso startRepeats = 0 Then
                            acTrans.GetObject(objId, acDbServ.OpenMode.ForWrite).Erase()

                        ElseIf startRepeats > 0 AndAlso Not loopIds.Contains(objId) Then
                            loopIds.Add(objId)
                            startRepeatCounts.Add(startRepeats)
                        End If
                    End If
                Next
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Adds to ids the id of every live entity in every block record, layouts and definitions
        ''' alike; ids is a reference type, so the caller sees the additions. Erased entities and
        ''' those with IsNewObject set are skipped. Any exception is swallowed and ends the walk,
        ''' for example a non-entity object in a block record failing DirectCast. ids then holds
        ''' only what was added so far.
        ''' </summary>
        Private Shared Sub AllEntityIds(ByVal ids As acDbServ.ObjectIdCollection, ByRef db As acDbServ.Database, ByRef trans As acDbServ.Transaction)
            Dim idBlockTable As acDbServ.ObjectId = db.BlockTableId
            Dim ent As acDbServ.Entity

            Try
                Dim blockTable As acDbServ.BlockTable = DirectCast(trans.GetObject(idBlockTable, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTable)
                For Each id As acDbServ.ObjectId In blockTable
                    Dim btrBlockTableRecord As acDbServ.BlockTableRecord = DirectCast(trans.GetObject(id, acDbServ.OpenMode.ForRead, False), acDbServ.BlockTableRecord)
                    For Each entId As acDbServ.ObjectId In btrBlockTableRecord
                        If Not entId.IsValid OrElse entId.IsErased OrElse entId.IsEffectivelyErased Then
                            Continue For
                        End If
                        ent = DirectCast(trans.GetObject(entId, acDbServ.OpenMode.ForRead, False), acDbServ.Entity)
                        If ent.IsNewObject Then
                            Continue For
                        End If
                        ids.Add(ent.Id)
                    Next
                Next
            Catch
            End Try
        End Sub
    End Class
End Namespace
