' Stand-in for AutoCAD's .NET API: layer filters, named by the library but given no members it calls.
Namespace Autodesk.AutoCAD.LayerManager
    Public Class LayerFilter
    End Class

    Public Class LayerGroup
        Inherits LayerFilter
    End Class

    Public Class LayerFilterCollection
        Inherits System.Collections.ObjectModel.Collection(Of LayerFilter)
    End Class
End Namespace
