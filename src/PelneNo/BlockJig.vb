Imports Autodesk.AutoCAD.DatabaseServices
Imports RenvaVo.UiHandler.UiDialogs
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace PelneNo
''' <summary>
''' Drags the rotation of a new reference to btr around its insertion point. Once the drag is
''' accepted the reference and its attributes are appended to the current space, in a transaction
''' nested in the caller's; a cancelled drag appends nothing.
''' </summary>
Public Class BlockJig
    Inherits EntityJig

    Public br As BlockReference
    Public rotation As Double
    Private ReadOnly m_pInsert As Point3d

    Public Sub New(ByVal btr As BlockTableRecord, ByVal pInsert As Point3d, ByVal dRotation As Double, ByVal dScale As Double)
        MyBase.New(New BlockReference(pInsert, btr.Id))
        br = Entity
        br.ScaleFactors = New Scale3d(dScale)
        br.Rotation = dRotation
        rotation = dRotation
        m_pInsert = pInsert

        If Currentdocument.Editor.Drag(Me).Status <> PromptStatus.OK Then Return
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim space As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            space.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            If btr.HasAttributeDefinitions Then Blocks.AddBlockAttribute(br, btr, tr)
            tr.Commit()
        End Using
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim opts As New JigPromptAngleOptions(vbLf & "Rotation of the block: ")
        opts.BasePoint = m_pInsert
        opts.UseBasePoint = True
        Dim res As PromptDoubleResult = prompts.AcquireAngle(opts)
        If res.Status <> PromptStatus.OK Then Return SamplerStatus.Cancel
        If res.Value = rotation Then Return SamplerStatus.NoChange
        rotation = res.Value
        Return SamplerStatus.OK
    End Function

    Protected Overrides Function Update() As Boolean
        br.Rotation = rotation
        Return True
    End Function
End Class
End Namespace
