Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports RenvaVo.Components.PelneNo

' A short example of RenvaVo.Components. It plays the host's part (AutoCAD, here its stand-in):
' it opens a drawing and defines a block; everything else is done by the library's own calls.
Module Program

    Sub Main(args As String())
        If args.Length > 0 AndAlso args(0) = "--controls" Then
            ControlsWindow.Run(args)
        Else
            RunDrawing()
        End If
    End Sub

    Sub RunDrawing()
        Dim doc As Document = Application.DocumentManager.Add("Example.dwg")
        Dim db As Database = doc.Database

        ' The host's part: a block DOOR with two attributes, an empty block and a layer nothing uses.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            For Each sName As String In {"DOOR", "SPARE"}
                Dim btr As New BlockTableRecord()
                btr.Name = sName
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)
                If sName = "DOOR" Then
                    Dim ln As New Line(New Point3d(0, 0, 0), New Point3d(1, 0, 0))
                    btr.AppendEntity(ln)
                    tr.AddNewlyCreatedDBObject(ln, True)
                    For Each sTag As String In {"NUMBER", "WIDTH"}
                        Dim ad As New AttributeDefinition()
                        ad.Tag = sTag
                        ad.TextString = "?"
                        ad.Position = New Point3d(0, If(sTag = "NUMBER", 1, 2), 0)
                        btr.AppendEntity(ad)
                        tr.AddNewlyCreatedDBObject(ad, True)
                    Next
                End If
            Next
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            Dim ltr As New LayerTableRecord()
            ltr.Name = "UNUSED"
            lt.Add(ltr)
            tr.AddNewlyCreatedDBObject(ltr, True)
            tr.Commit()
        End Using

        ' Blocks.InsertBlock: a reference with its attributes filled.
        Dim htAtt As New Hashtable From {{"NUMBER", "D-01"}, {"WIDTH", "900"}}
        Dim idRef As ObjectId = Blocks.InsertBlock("DOOR", 2.0, Math.PI / 2, New Point3d(10, 5, 0), htAtt, ObjectId.Null)
        Console.WriteLine("InsertBlock: reference " & idRef.Handle.ToString())
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(idRef, OpenMode.ForRead)
            For Each idAtt As ObjectId In br.AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(idAtt, OpenMode.ForRead)
                Console.WriteLine("  attribute " & ar.Tag & " = " & ar.TextString & " at " & ar.Position.ToString())
            Next
            tr.Commit()
        End Using

        ' DictionaryData: save a set into the drawing and read it back into a new object.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ddSave As New DictionaryData("EXAMPLE")
            ddSave.Add("Author", "Example")
            ddSave.Add("Revision", "2")
            ddSave.SaveToDatabase(db)
            tr.Commit()
        End Using
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ddLoad As New DictionaryData("EXAMPLE")
            ddLoad.LoadFromDatabase(db)
            For Each kv As KeyValuePair(Of String, String) In ddLoad.Items
                Console.WriteLine("DictionaryData: " & kv.Key & " = " & kv.Value)
            Next
            tr.Commit()
        End Using

        ' Utils.RegisterApp, then a purge of unused blocks, layers and application names.
        Console.WriteLine("RegisterApp RENVAVO_EXAMPLE: " & Utils.RegisterApp("RENVAVO_EXAMPLE", doc).ToString())
        Dim before As List(Of String) = TableNames(db)
        DrawingCleanup.Purge(DrawingCleanup.PurgeItem.Blocks Or DrawingCleanup.PurgeItem.Layers Or DrawingCleanup.PurgeItem.ApplicationName)
        Dim after As List(Of String) = TableNames(db)
        Console.WriteLine("Purge removed: " & String.Join(", ", before.Except(after)))

        ' Zoom.ModelZoomExtents and the view it left.
        Zoom.ModelZoomExtents()
        Dim vw As ViewTableRecord = doc.Editor.GetCurrentView()
        Console.WriteLine("View: center " & vw.CenterPoint.ToString() & ", width " & vw.Width.ToString("0.###") & ", height " & vw.Height.ToString("0.###"))
    End Sub

    ' The names of the drawing's blocks, layers and registered applications.
    Function TableNames(db As Database) As List(Of String)
        Dim names As New List(Of String)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For Each idTable As ObjectId In {db.BlockTableId, db.LayerTableId, db.RegAppTableId}
                Dim st As SymbolTable = tr.GetObject(idTable, OpenMode.ForRead)
                For Each id As ObjectId In st
                    names.Add(st.GetType().Name.Replace("Table", "") & " " & CType(tr.GetObject(id, OpenMode.ForRead), SymbolTableRecord).Name)
                Next
            Next
            tr.Commit()
        End Using
        Return names
    End Function

End Module
