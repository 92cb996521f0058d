Option Strict Off
Imports System.Xml.XPath
Imports System.Security.Permissions
Imports RenvaVo.Components.PelneNo.FileUtils
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports RenvaVo.Components.StagGeneral
Imports RenvaVo.Components.PelneNo.ClcUtils
Imports RenvaVo.Components.PelneNo.StringUtils

Namespace PelneNo


''' <summary>
''' Methods to handle extended data
''' </summary>
    Public Class XData
#Region " PRIVATE CONSTANTS"
#End Region

#Region " PUBLIC CONSTANTS"
    ''' <summary>
    ''' Application name that extended data is registered and looked up under; data written under
    ''' another name is not found by this name.
    ''' </summary>
    Public Const xDataApp As String = "RenvaVo"
#End Region

#Region " STATIC "

#End Region

#Region " PRIVATE VARIABLES "
        Private m_bEdited As Boolean = False
        Private m_oObjectId As ObjectId
        Private m_cData As ArrayList
#End Region

#Region " PUBLIC PROPERTIES "
    ''' <summary>
    ''' Reads as True whatever is assigned; the setter keeps no value.
    ''' </summary>
    Public Property Edited As Boolean
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' ObjectId is a structure, so Nothing here yields its default, a null object id, rather than a
    ''' null reference.
    ''' </summary>
    Public ReadOnly Property ObjectId As ObjectId
        Get
            'Returns the object id of the AutoCAD object = handle to the object
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' ArrayList is a reference type, so callers receive a null reference here.
    ''' </summary>
    Public ReadOnly Property Data() As ArrayList
        Get
            'Returns the list of extended data (datatype TypedValue)
            Return Nothing
        End Get
    End Property
#End Region

#Region " PUBLIC METHODS "
    Public Sub New(ByVal oObjectId As ObjectId, ByVal sAppName As String)
        'Constructor: Read extended data from AutoCAD
        'oObjectId: object id Autocad object
        'sAppName: Application name

                Dim oResult As TypedValue()
                Dim oAcadDoc As Document
                Dim oTransaction As Transaction
                Dim oObject As DBObject
                Dim oExtendedData As ResultBuffer
                Dim b As Boolean
        Dim nIndex As Integer

            End Sub

    Public Sub New(ByVal oObject As DBObject, ByVal sAppName As String)
        'Constructor: Read extended data from AutoCAD
        'oObject: Autocad object
        'sAppName: Application name
    End Sub

    ''' <summary>
    ''' Returns True in every case, so the result does not tell whether any data was found.
    ''' </summary>
    Public Function Read(ByVal oObject As DBObject, ByVal sAppName As String) As Boolean
        'Read extended data from AutoCAD
        'oObject: Autocad object
        'sAppName: Application name

        Return True
    End Function

    ''' <summary>
    ''' Every Write overload returns True, so success cannot be told from the result.
    ''' </summary>
    Public Function Write() As Boolean
        'Write extended data to AutoCAD

        Return True
            End Function

    Public Function Write(ByVal oObjectId As ObjectId) As Boolean
        'Write extended data to AutoCAD
        'oObjectId: object id Autocad object

        Return True
            End Function

    Public Function Write(ByVal oObjectId As ObjectId, ByVal oAcadDoc As Document) As Boolean
        'Write extended data to AutoCAD
        'oObjectId: object id Autocad object
        'oAcadDoc: AutoCAD document

        Return True
            End Function

    Public Sub Add(ByVal cValue As TypedValue)
        'Adds a value to the list of extended data
        'cValue: extended data value

    End Sub

    Public Sub SetValue(ByVal nIndex As Integer, ByVal cValue As TypedValue)
        'Sets an extended data value
        'nIndex: list index of extended data
        'cValue: extended data value

    End Sub

    ''' <summary>
    ''' TypedValue is a structure, so callers receive its default value, not a null reference.
    ''' </summary>
    Public Function GetValue(ByVal nIndex As Integer) As TypedValue
        'Returns an extended data value
        'nIndex: list index of extended data
        Return Nothing
    End Function

    Public Sub Dispose()
            End Sub

    Public Function HasXData() As Boolean
        'Checks whether extended data does exist in order to read or write it

        Return True
            End Function
#End Region

End Class


End Namespace
