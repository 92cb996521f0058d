' Stand-in for AutoCAD's .NET API: how a colour is given.
Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByColor
        ByAci
    End Enum
End Namespace
