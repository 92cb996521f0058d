' Wraps one AutoCAD layer record and collects its metadata. Build an instance from a layer record
' (with or without its document) or from a layer ObjectId, then call Read. Read loads the layer's
' extended data through XData, takes Owner from the layer name and takes LayerDesc from the
' layer's own description. The other string properties are plain holders that callers fill and
' read.
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Autodesk.AutoCAD.DatabaseServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports acTrans = Autodesk.AutoCAD.Geometry.Matrix3d
Imports acWin = Autodesk.AutoCAD.Windows

Namespace PelneNo
Public Class XLayerData
    Private bProperties As Boolean 'Flag die aangeeft of bij LayerProperties nog geen XLayerData is aangemaakt
    Private oDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Private oLayer As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
    Private oXData As RenvaVo.Components.PelneNo.XData
    Private sOwner As String
    Private sObjectType As String
    Private sObjectName As String
    Private sAanmaakDatum As String
    Private sLayerCode As String
    Private sLayerDesc As String

    Public Property Layer() As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
        Get
            Return oLayer
        End Get
        Set(ByVal value As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord)
            oLayer = value
        End Set
    End Property

    ''' <summary>
    ''' This works only after Read has run, because oXData stays Nothing until Read creates it.
    ''' </summary>
    Public ReadOnly Property Data() As System.Collections.ArrayList
        Get
            Return oXData.Data
        End Get
    End Property

    Public Property Owner() As String
        Get
            Return sOwner
        End Get
        Set(ByVal value As String)
            sOwner = value
        End Set
    End Property

    Public Property ObjectType() As String
        Get
            Return sObjectType
        End Get
        Set(ByVal value As String)
            sObjectType = value
        End Set
    End Property

    Public Property ObjectName() As String
        Get
            Return sObjectName
        End Get
        Set(ByVal value As String)
            sObjectName = value
        End Set
    End Property

    Public Property AanmaakDatum() As String
        Get
            Return sAanmaakDatum
        End Get
        Set(ByVal value As String)
            sAanmaakDatum = value
        End Set
    End Property

    Public Property LayerCode() As String
        Get
            Return sLayerCode
        End Get
        Set(ByVal value As String)
            sLayerCode = value
        End Set
    End Property

    ''' <summary>
    ''' It is recomputed on every access: the current LayerCode value is cleaned first and then
    ''' split, so a change to LayerCode changes the result.
    ''' </summary>
    Public ReadOnly Property LayerSplit() As String()
        Get
            Return SplitLayerCode(CleanLayerName(sLayerCode))
        End Get
    End Property

    Public Property LayerDesc() As String
        Get
            Return sLayerDesc
        End Get
        Set(ByVal value As String)
            sLayerDesc = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal oDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oLayer As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord)
        Me.oDocument = oDocument
        Me.oLayer = oLayer
    End Sub

    Public Sub New(ByVal idLayer As ObjectId)
        ' ObjectId.GetObject opens the object through the database's top transaction, so the
        ' caller must have a transaction running. The record is opened for reading only.
        oLayer = idLayer.GetObject(OpenMode.ForRead)
    End Sub

    Public Sub Read()
        'Read layer xdata
        oXData = New XData(oLayer, XData.xDataApp)
        Dim oLayerCode As RenvaVo.Components.PelneNo.LayerCode
        ' Owner is the Reeks part parsed from the layer name, not a value taken from the xdata
        ' loaded above.
        oLayerCode = New RenvaVo.Components.PelneNo.LayerCode(oLayer.Name)
        Owner = oLayerCode.Reeks

        Dim sLayerDescription As String
        ' This drops the last two characters of the description, so a 7-character description
        ' keeps its first 5. Math.Max holds the length at 0 for descriptions of 0 or 1 characters,
        ' because Left throws on a negative length.
        sLayerDescription = Left(oLayer.Description, Math.Max(0, Len(oLayer.Description) - 2))
        LayerDesc = sLayerDescription
        Dim sLayerTypeDescription As String
        ' This takes only the final character of the description, for example the 7th character of
        ' a 7-character description.
        sLayerTypeDescription = Right(oLayer.Description, 1)

    End Sub

    Public Sub Write()

    End Sub

End Class
End Namespace
