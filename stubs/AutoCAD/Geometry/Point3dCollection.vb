' Stand-in for AutoCAD's .NET API: an ordered list of points.
Namespace Autodesk.AutoCAD.Geometry
    Public Class Point3dCollection
        Inherits System.Collections.ObjectModel.Collection(Of Point3d)
    End Class
End Namespace
