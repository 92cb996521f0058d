' Stand-in for AutoCAD's .NET API: how a colour is given.
Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByLayer
        ByBlock
        ByColor
        ByAci
        None
    End Enum
End Namespace
