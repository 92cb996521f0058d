' Inserts block references into the current space from block definitions already in the working
' drawing, with optional scale, rotation, layer and attribute values. The InsertBlock overloads
' all pass their arguments to the six-parameter version, which locks the document, opens one
' transaction, creates and appends the reference, then calls AddBlockAttribute and
' FillBlockAttributes within that transaction before committing. Attribute values arrive as a
' Hashtable keyed by attribute tag. InsertBlockWithJig prompts for an insertion point before it
' locks anything and hands the definition to BlockJig. GetDimArrowObjectId looks up a block table
' record by name.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports RenvaVo.UiHandler.UiDialogs
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors

Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Namespace PelneNo
Public Class Blocks

#Region "Functions for import of block definitions from dwg files"
    ''' <summary>
    ''' Passes rotation 0, no attribute data and ObjectId.Null as the layer (Nothing for this
    ''' structure is its default value), so the layer step in the main overload is skipped.
    ''' </summary>
    Public Shared Function InsertBlock(ByVal sBlockName As String, ByVal dScale As Double, ByVal pInsertion As Point3d) As ObjectId
        Return InsertBlock(sBlockName, dScale, 0, pInsertion, Nothing, Nothing)
    End Function

    Public Shared Function InsertBlock(ByVal sBlockName As String, ByVal dScale As Double, ByVal dRotation As Double, ByVal pInsertion As Point3d) As ObjectId
        Return InsertBlock(sBlockName, dScale, dRotation, pInsertion, Nothing, Nothing)
    End Function

    Public Shared Function InsertBlock(ByVal sBlockName As String, ByVal dScale As Double, ByVal dRotation As Double, ByVal pInsertion As Point3d, _
                                       ByVal idLayer As ObjectId) As ObjectId
        Return InsertBlock(sBlockName, dScale, dRotation, pInsertion, Nothing, idLayer)
    End Function

    Public Shared Function InsertBlock(ByVal sBlockName As String, ByVal dScale As Double, ByVal pInsertion As Point3d, ByVal htAttData As Hashtable) As ObjectId
        Return InsertBlock(sBlockName, dScale, 0, pInsertion, htAttData, Nothing)
    End Function

    ''' <summary>
    ''' Main overload: every other InsertBlock ends here, and the steps must run in order: check the
    ''' name, create the reference, add it to the database, build attribute references, fill them,
    ''' then commit.
    ''' </summary>
    Public Shared Function InsertBlock(ByVal sBlockName As String, ByVal dScale As Double, ByVal dRotation As Double, ByVal pInsertion As Point3d, ByVal htAttData As Hashtable, _
                                       ByVal idLayer As ObjectId) As ObjectId
        ' Stays at its default value until the committed reference's id is copied into it.
        Dim idBlockRef As New ObjectId

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Currentdocument.Editor
        ' The Using block disposes the transaction before the lock, and disposing a transaction
        ' that was never committed rolls back its changes.
        Using docLock As DocumentLock = Currentdocument.LockDocument(), acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim bkTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)

            ' Precondition: the definition must already be in the block table; otherwise
            ' ThrowException is called with a message asking the caller to load the block first.
            If Not bkTable.Has(sBlockName) Then
                ThrowException(COMTypeConstants.COMERR_INVALID_INPUT, "Load block with name " & sBlockName & " before calling the InsertBlock method!")
            End If

            Dim btrX As BlockTableRecord = acTrans.GetObject(bkTable(sBlockName), OpenMode.ForRead)

            ' The current space is model space or the active layout, opened for write so that
            ' AppendEntity can add to it.
            Dim currentSpace As BlockTableRecord _
            = DirectCast(db.CurrentSpaceId.GetObject _
            (OpenMode.ForWrite), BlockTableRecord)

            Dim br As New BlockReference(pInsertion, btrX.Id)

            ' Uniform scale: a dScale of 2 gives X, Y and Z factors of 2, 2, 2.
            br.ScaleFactors = New Scale3d(dScale)
            ' AutoCAD entity rotation is in radians, so callers pass radians, not degrees.
            br.Rotation = dRotation

            ' ObjectId.Null means no layer was given, and the reference keeps whatever layer it
            ' has on creation.
            If idLayer <> ObjectId.Null Then
                br.LayerId = idLayer
            End If

            currentSpace.AppendEntity(br)

            ' Registering the new reference with the transaction is what lets the commit keep it
            ' in the database.
            acTrans.AddNewlyCreatedDBObject(br, True)

            ' The attributes follow br into the database, so br must be in it first.
            'Do we have a block attribute definition
            If (btrX.HasAttributeDefinitions = True) Then
                'br = blockreference
                'acTrans = transaction
                AddBlockAttribute(br, btrX, acTrans)
            End If


            ' This runs after AddBlockAttribute so that the attribute references exist when values
            ' are written; tags that are missing from the table keep their default text.
            If htAttData IsNot Nothing Then
                'br = blockreference
                'acTrans = transaction
                FillBlockAttributes(br, btrX, acTrans, htAttData)
            End If

            acTrans.Commit()

            ' br.Id is read after the commit, when the reference belongs to the database.
            idBlockRef = br.Id

            ' Redraws the screen so the new reference shows at once.
            ed.UpdateScreen()
        End Using
        Return idBlockRef
    End Function

    Public Shared Sub InsertBlockWithJig(ByVal sBlockName As String, ByVal dScale As Double)
        InsertBlockWithJig(sBlockName, dScale, Nothing)
    End Sub

    ''' <summary>
    ''' The point is requested before the document is locked, so cancelling the prompt leaves the
    ''' drawing untouched.
    ''' </summary>
    Public Shared Sub InsertBlockWithJig(ByVal sBlockName As String, ByVal dScale As Double, ByVal htAttData As Hashtable)
        Dim dDefaultRot As Double = 0.0

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Currentdocument.Editor

        Dim pPtOpts As New PromptPointOptions("Point where the block is to be inserted")
        Dim pPtRes As PromptPointResult = ed.GetPoint(pPtOpts)
        ' Any status other than OK, such as a cancelled prompt, ends the method with no changes.
        If pPtRes.Status <> (PromptStatus.OK) Then
            Return
        End If

        Dim pInsertion As Point3d = pPtRes.Value

        ' ANGDIR is 0 when angles are measured counterclockwise and 1 when clockwise; its value is
        ' compared as a string below.
        Dim sAngDir As String = AcadApp.GetSystemVariable("ANGDIR")

        Using docLock As DocumentLock = Currentdocument.LockDocument(), acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim bkTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)

            ' Check to see the block exists.
            If bkTable.Has(sBlockName) = True Then
                'Open the block definition for this block from the block table.
                Dim idBTR As ObjectId = bkTable(sBlockName)
                ' Read-only is enough here, because the reference is built from this definition
                ' rather than changing it.
                Dim btr As BlockTableRecord = acTrans.GetObject(idBTR, OpenMode.ForRead)

                ' btr = defined block
                ' pInsertion = insert point
                If dDefaultRot = Nothing Then dDefaultRot = 0
                ' dDefaultRot = 0, block rotation
                ' dScale = block scale

                ' Start the custom BlockJig.
                Dim jig As BlockJig = New BlockJig(btr, pInsertion, dDefaultRot, dScale)
                Dim dblockrot As Double = jig.rotation
                ' When ANGDIR is "0" the sign is flipped: a jig rotation of 0.5 becomes -0.5.
                If sAngDir = "0" Then
                    dblockrot = -dblockrot
                End If

                ' Attribute values go into the jig's reference within the same transaction, so
                ' they are kept by the commit that follows.
                If htAttData IsNot Nothing Then
                    'jig.br = blockreference
                    'acTrans = transaction
                    FillBlockAttributes(jig.br, btr, acTrans, htAttData)
                End If

            Else
                ' Unlike InsertBlock, a missing name here is only reported on the command line;
                ' the transaction is still committed, with no changes in it.
                ed.WriteMessage(vbLf & "Block name [" & sBlockName & "] does not exist. ")
            End If

            ' Show new block reference to the screen (end jig operations).
            acTrans.Commit()


            ed.UpdateScreen()
        End Using

    End Sub
#End Region

#Region "functions for building and unpacking attributes"

    ''' <summary>
    ''' For each non-constant attribute definition in btr, creates a matching AttributeReference on
    ''' br. The transaction must be the one that holds br, because each new reference is registered
    ''' with it.
    ''' </summary>
    Public Shared Sub AddBlockAttribute(ByRef br As BlockReference, ByRef btr As BlockTableRecord, ByRef acTrans As Transaction)
        Dim ent As Entity
        Dim attdef As AttributeDefinition

        'Loop through entities in the block table record
        For Each idEnt As ObjectId In btr
            ent = acTrans.GetObject(idEnt, OpenMode.ForRead)
            'Look for attribute definitions
            If ent Is Nothing = False Then
                If TypeOf ent Is AttributeDefinition Then
                    attdef = ent
                    ' Constant attributes show the value stored in the definition, so they get no
                    ' reference on the block.
                    If attdef.Constant Then
                        'Skip const
                        Continue For
                    End If

                    Dim attref As Autodesk.AutoCAD.DatabaseServices.AttributeReference = New Autodesk.AutoCAD.DatabaseServices.AttributeReference()
                    ' BlockTransform carries the insertion point, scale and rotation, so the
                    ' attribute is placed relative to where br sits. For example, a definition at
                    ' 1,0 in a block inserted at 10,10 with scale 2 lands at 12,10.
                    attref.SetAttributeFromBlock(attdef, br.BlockTransform)
                    br.AttributeCollection.AppendAttribute(attref)

                    acTrans.AddNewlyCreatedDBObject(attref, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the TextString of every attribute reference whose Tag is a key in htAttData. A default
    ''' Hashtable compares string keys case-sensitively, so a key "name" does not match the tag
    ''' "NAME". References whose tags are not in the table keep their text.
    ''' </summary>
    Public Shared Sub FillBlockAttributes(ByRef br As BlockReference, ByRef btr As BlockTableRecord, ByRef acTrans As Transaction, ByVal htAttData As Hashtable)
        Dim ent As Entity
        Dim attdef As AttributeDefinition

        If Not br.AttributeCollection Is Nothing Then
            'Loop through entities in the block table record
            For Each idEnt As ObjectId In btr
                ent = acTrans.GetObject(idEnt, OpenMode.ForRead)
                'Look for attribute definitions
                If ent Is Nothing = False Then
                    If TypeOf ent Is AttributeDefinition Then
                        attdef = ent
                        If attdef.Constant Then
                            'Skip const
                            Continue For
                        End If

                        Dim attrEnum = br.AttributeCollection.GetEnumerator()
                        While attrEnum.MoveNext
                            'Check if hashtable has key (cause could be more than one)
                            Dim attref As AttributeReference = acTrans.GetObject(attrEnum.Current, OpenMode.ForWrite)
                            If attref IsNot Nothing Then
                                If htAttData.ContainsKey(attref.Tag) Then
                                    ' The Hashtable value is an Object and is converted to a
                                    ' String when assigned.
                                    attref.TextString = htAttData.Item(attref.Tag)
                                End If
                            End If
                        End While

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes sData to the first attribute reference in collection order, whatever its tag. A
    ''' reference with no attributes is left unchanged.
    ''' </summary>
    Public Shared Sub FillFirstAttribute(ByRef br As BlockReference, ByRef acTrans As Transaction, ByVal sKey As String, ByVal sData As String)
        If Not br.AttributeCollection Is Nothing Then
            ' Cycle through attributes in the AttributeCollection and take the first
            Dim attrEnum = br.AttributeCollection.GetEnumerator()
            If attrEnum.MoveNext Then
                ' Obtain the first AttributeReference, appended 
                ' to the selected blockreference and fill in prompt value
                Dim attref As AttributeReference = acTrans.GetObject(attrEnum.Current, OpenMode.ForWrite)
                If attref IsNot Nothing Then
                    attref.TextString = sData
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Behaves like FillFirstAttribute but returns True only when a first attribute reference was
    ''' found and written, and False when there is none.
    ''' </summary>
    Public Shared Function FillAttributeValue(ByRef br As BlockReference, ByRef acTrans As Transaction, ByVal sKey As String, ByVal sData As String) As Boolean
        Dim bResult As Boolean = False
        If Not br.AttributeCollection Is Nothing Then
            ' Cycle through attributes in the AttributeCollection and take the first
            Dim attrEnum = br.AttributeCollection.GetEnumerator()
            If attrEnum.MoveNext Then
                ' Obtain the first AttributeReference, appended 
                ' to the selected blockreference and fill in prompt value
                Dim attref As AttributeReference = acTrans.GetObject(attrEnum.Current, OpenMode.ForWrite)
                If attref IsNot Nothing Then
                    attref.TextString = sData
                    bResult = True
                End If
            End If
        End If

        Return bResult
    End Function

    Public Shared Function BitmapFromDWG(ByVal sFile As String) As Bitmap
        Return Nothing
    End Function

    Public Shared Function IsDynamicBlock(ByVal sBlockName As String) As Boolean
        Return True
    End Function

    <CommandMethod("DBP")> Public Sub DynamicBlockProps()

    End Sub

    Private Shared Sub DynamicBlockHelper(ByVal oFirst As Object, ByVal oSecond As Object, ByVal oThird As Object)

    End Sub
#End Region

    ''' <summary>
    ''' Finds the id of the block table record with the given name in the working database. The
    ''' transaction is used only for reading and ends without a commit, and the returned id can
    ''' still be used after it closes.
    ''' </summary>
    Public Shared Function GetDimArrowObjectId(ByVal sArrowName As String) As ObjectId
        Dim idBlock As ObjectId = Nothing

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Currentdocument.Editor

        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim bkTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
            idBlock = bkTable(sArrowName)
        End Using

        Return idBlock
    End Function

End Class
End Namespace
