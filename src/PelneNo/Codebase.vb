Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Win32

Namespace PelneNo
''' <summary>
''' Helpers shared by the PelneNo classes. Being a module, its members are reached without the
''' module's name anywhere in the PelneNo namespace.
''' </summary>
Public Module Codebase
    ''' <summary>
    ''' Selects the text style table in GetSymbol.
    ''' </summary>
    Public Const TagTextStyles As Integer = 1

    ''' <summary>
    ''' The point at dDistance from pBase in direction dAngle (radians, from the X axis), with Z
    ''' set to dZ.
    ''' </summary>
    Public Function CalculatePoint(ByVal pBase As Point3d, ByVal dDistance As Double, ByVal dAngle As Double, ByVal dZ As Double) As Point3d
        Return New Point3d(pBase.X + dDistance * Math.Cos(dAngle), pBase.Y + dDistance * Math.Sin(dAngle), dZ)
    End Function

    ''' <summary>
    ''' Looks sName up in the table that nTag selects, in db or, when db is Nothing, in the working
    ''' database. Returns 1 and sets idSymbol when found, else 0 with idSymbol left as it was.
    ''' </summary>
    Public Function GetSymbol(ByVal db As Database, ByVal nTag As Integer, ByVal sName As String, ByRef idSymbol As ObjectId) As Integer
        If db Is Nothing Then db = HostApplicationServices.WorkingDatabase
        If nTag <> TagTextStyles OrElse String.IsNullOrEmpty(sName) Then Return 0
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim table As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
            If Not table.Has(sName) Then Return 0
            idSymbol = table(sName)
        End Using
        Return 1
    End Function

    ''' <summary>
    ''' The key sSubFolder below AutoCAD's product key in HKEY_CURRENT_USER, opened to read;
    ''' Nothing when it does not exist.
    ''' </summary>
    Public Function GetAutocadHKCUReadOnlyFolder(ByVal sSubFolder As String) As RegistryKey
        Return Registry.CurrentUser.OpenSubKey(HostApplicationServices.Current.UserRegistryProductRootKey & "\" & sSubFolder, False)
    End Function

    ''' <summary>
    ''' As GetAutocadHKCUReadOnlyFolder, opened to write and created when missing.
    ''' </summary>
    Public Function GetAutocadHKCUReadWriteSubFolder(ByVal sSubFolder As String) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey(HostApplicationServices.Current.UserRegistryProductRootKey & "\" & sSubFolder)
    End Function

    ''' <summary>
    ''' A layer name without the "xref|" prefix of a dependent layer and surrounding spaces.
    ''' </summary>
    Public Function CleanLayerName(ByVal sLayerName As String) As String
        If sLayerName Is Nothing Then Return ""
        Return sLayerName.Substring(sLayerName.LastIndexOf("|"c) + 1).Trim()
    End Function

    ''' <summary>
    ''' The parts of a layer code, separated by "-": "A-21-Wall" gives A, 21 and Wall.
    ''' </summary>
    Public Function SplitLayerCode(ByVal sLayerCode As String) As String()
        Return sLayerCode.Split("-"c)
    End Function
End Module

''' <summary>
''' A layer name read as a layer code; its first part is the series (reeks), the owner.
''' </summary>
Public Class LayerCode
    Private ReadOnly m_sParts As String()

    Public Sub New(ByVal sLayerName As String)
        m_sParts = SplitLayerCode(CleanLayerName(sLayerName))
    End Sub

    Public ReadOnly Property Reeks As String
        Get
            Return m_sParts(0)
        End Get
    End Property
End Class

''' <summary>
''' Where the library finds its RenvaVo.XML settings file.
''' </summary>
Public NotInheritable Class RenvaVoConnection
    Public Shared Function GetRenvaVo_INI_Directory() As String
        Return RenvaVo.Resources.sMainPath
    End Function
End Class
End Namespace
