Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace PelneNo
''' <summary>
''' Shared helpers that change the current view of the active document. Each public entry point ends
''' in ZoomToWindow.
''' </summary>
Public Class Zoom

    '' ModelZoomExtents
    ''----------------------------------------------------------------------------------
    ''Perform a Zoom Extents on the Model
    ''Parameters: None
    ''Return Value: None
    Public Shared Sub ModelZoomExtents()

        Dim pMinPoint As Point3d
        Dim pMaxPoint As Point3d

        ''Get the currently active Document object
        Dim pDoc As Document = Core.Application.DocumentManager.MdiActiveDocument

        ' The active document's own database: it is not disposed here.
        Dim pDB As Database = pDoc.Database

            Using oTrans As Transaction = pDB.TransactionManager.StartTransaction
                Dim oBlkTbl As BlockTable = oTrans.GetObject(pDB.BlockTableId, OpenMode.ForRead)
                Dim oBlkRec As BlockTableRecord = oTrans.GetObject(oBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                ' The extents come from the database's stored Extmin and Extmax values, not from
                ' scanning model space entities.
                pMinPoint = pDB.Extmin
                pMaxPoint = pDB.Extmax

                ''Need to update the view of the model
                ZoomToWindow(pMinPoint, pMaxPoint)

                ''All done :-)
                oTrans.Commit()
            End Using    ''Transaction

    End Sub   ''ModelZoomExtents


    '' ZoomToBoundary
    ''----------------------------------------------------------------------------------
    ''Zoom the view to a rectangular boundary by specifying its lower-left corner and
    ''its upper-right corner
    ''Parameters: Lower-left corner and upper-right corner
    ''  Drawing unit space coordinates
    ''  Note, Both the Z-coordinate of lower-left corner and upper-right corner
    ''  are ignored
    ''Return Value: None
    ''
    Public Shared Sub ZoomToBoundary(ByVal pLowerleft As Point2d, ByVal pUpperRight As Point2d)

        ''Create a new point (pLowerleft.X, pLowerleft.Y, 0) for the lower-left corner
        Dim pBoundaryLowerLeft As Point3d = New Point3d(pLowerleft.X, pLowerleft.Y, 0)

        ''Create a new point (pUpperRight.X, pUpperRight.Y, 0) for the upper-right corner
        Dim pBoundaryUpperRight As Point3d = New Point3d(pUpperRight.X, pUpperRight.Y, 0)

        ''Change the view by the new boundary
        ZoomToWindow(pBoundaryLowerLeft, pBoundaryUpperRight)

    End Sub   ''ZoomToBoundary


    Public Shared Sub ZoomToBoundary(ByVal pLowerleft As Point3d, ByVal pUpperRight As Point2d)

        ''Create a new point (pLowerleft.X, pLowerleft.Y, 0) for the lower-left corner
        Dim pBoundaryLowerLeft As Point3d = New Point3d(pLowerleft.X, pLowerleft.Y, 0)

        ''Create a new point (pUpperRight.X, pUpperRight.Y, 0) for the upper-right corner
        Dim pBoundaryUpperRight As Point3d = New Point3d(pUpperRight.X, pUpperRight.Y, 0)

        ''Change the view by the new boundary
        ZoomToWindow(pBoundaryLowerLeft, pBoundaryUpperRight)

    End Sub   ''ZoomToBoundary


    ''' <summary>
    ''' This overload keeps the Z of both corners, while the other overloads use zero for Z.
    ''' </summary>
    Public Shared Sub ZoomToBoundary(pLowerleft As Point3d, pUpperRight As Point3d)

        ''Create a new point (0, 0, 0) for the lower-left corner
        Dim pBoundaryLowerLeft As Point3d = New Point3d(0, 0, 0)

        ''Create a new point (pUpperRight.X, pUpperRight.Y, 0) for the upper-right corner
        Dim pBoundaryUpperRight As Point3d = New Point3d(pUpperRight.X, pUpperRight.Y, 0)

        ''Change the view by the new boundary
        ZoomToWindow(New Point3d(pLowerleft.X, pLowerleft.Y, pLowerleft.Z), New Point3d(pUpperRight.X, pUpperRight.Y, pUpperRight.Z))

    End Sub   ''ZoomToBoundary


    ''-----------------------------------------------------------------------------------
    ''Zoom the view to the viewport around a collection of points
    ''Parameters:
    ''  pcBoundary - collection of points
    ''Return Value: None
    ''
    Public Shared Sub ZoomToBoundary(ByVal pcBoundary As Point3dCollection)

        ' Both corners always have Z set to 0, so the points are flattened onto the XY plane.
        Dim pMinWorld As Point3d     ''lower-left point of the boundary points
        Dim pMaxWorld As Point3d     ''upper-right point of the boundary points

        ''Check to see if we have any points in the collection
        If pcBoundary.Count = 0 Then
            ''No points in this collection, exit
            Exit Sub
        End If   ''If

        ''Initialize the min, max points to the first point in the collection
        pMinWorld = New Point3d(pcBoundary.Item(0).X, pcBoundary.Item(0).Y, 0)
        ' With a single point, min and max are equal, so the view gets zero width and height.
        pMaxWorld = New Point3d(pcBoundary.Item(0).X, pcBoundary.Item(0).Y, 0)

        ''Walk thru all of the points in the collection
        Dim i As Integer

        ' The loop starts at 1 because item 0 has already set the starting min and max.
        For i = 1 To pcBoundary.Count - 1
            Dim pPicked As Point3d = pcBoundary.Item(i)

            ''Find the min, max points
            pMinWorld = New Point3d(Math.Min(pPicked.X, pMinWorld.X), Math.Min(pPicked.Y, pMinWorld.Y), 0)
            ' For example, the points (2,5), (-1,7) and (4,3) give min (-1,3) and max (4,7).
            pMaxWorld = New Point3d(Math.Max(pPicked.X, pMaxWorld.X), Math.Max(pPicked.Y, pMaxWorld.Y), 0)

        Next   ''For

        ''Change the view by the new boundary
        ZoomToWindow(pMinWorld, pMaxWorld)

    End Sub   ''ZoomToBoundary


    '' ZoomToWindow
    ''-----------------------------------------------------------------------------------
    ''Change the current view so that it exactly encloses the boundary defined by
    ''pMinPoint as the lower-left corner, and pMaxPoint as the upper-right corner.
    ''Parameters:
    ''  pMinPoint - lower-left point of the boundary (Point3d, world coordinates)
    ''  pMaxPoint - upper-right point of the boundary (Point3d, world coordinates)
    ''Return Value: None
    ''
    Private Shared Sub ZoomToWindow(pMinPoint, pMaxPoint)

        ' The parameters are untyped Objects, so anything other than a boxed Point3d fails here at
        ' runtime with a cast error.
        Dim pMin As Point3d = CType(pMinPoint, Point3d)
        Dim pMax As Point3d = CType(pMaxPoint, Point3d)

        ''Get the currently active Document object
        Dim pDoc As Document = Core.Application.DocumentManager.MdiActiveDocument

        ' Edits to this record only take effect once it is passed back through SetCurrentView
        ' below.
        Using oView As ViewTableRecord = pDoc.Editor.GetCurrentView()

            ''Matrix from the view coordinates to the world coordinates and back
            Dim mViewToWorld As Matrix3d = Matrix3d.Rotation(-oView.ViewTwist, oView.ViewDirection, oView.Target) *
                                           Matrix3d.Displacement(oView.Target - Point3d.Origin) *
                                           Matrix3d.PlaneToWorld(oView.ViewDirection)
            ' The inverse maps world points into the view's own plane, so width and height are
            ' measured along the screen axes.
            Dim mWorldToView As Matrix3d = mViewToWorld.Inverse()

            ''Boundary in view coordinates
            Dim oExtents As New Extents3d(pMin.TransformBy(mWorldToView), pMin.TransformBy(mWorldToView))
            ' After a twist or a non-plan view direction, the transformed corners need not be
            ' lower-left and upper-right, so the box is grown from both of them.
            oExtents.AddPoint(pMax.TransformBy(mWorldToView))

            ''Set the new size and center of the view
            oView.Width = oExtents.MaxPoint.X - oExtents.MinPoint.X
            oView.Height = oExtents.MaxPoint.Y - oExtents.MinPoint.Y
            ' For example, view corners (0,0) and (10,4) give width 10, height 4 and center (5,2).
            oView.CenterPoint = New Point2d((oExtents.MinPoint.X + oExtents.MaxPoint.X) / 2,
                                            (oExtents.MinPoint.Y + oExtents.MaxPoint.Y) / 2)

            ''Update the current view
            pDoc.Editor.SetCurrentView(oView)

        End Using   ''ViewTableRecord

    End Sub   ''ZoomToWindow

End Class
End Namespace
