Option Strict Off
Imports System.Xml
Imports System.Xml.XPath
Imports System.Security.Permissions
Imports RenvaVo.Components.PelneNo.FileUtils
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Namespace PelneNo
''' <summary>
''' Methods to handle extended data for the layer 0
''' </summary>
Public Class XLayerZeroData
    Private m_bEdited As Boolean = False
    Private m_oDoc As Document
#Region " XML data"
    Private m_oXData As XData

    Private m_sUnitScale As String          'Unit system (DIN / ANSI), originally only German columns available (DIN); Factor for conversion of US feet to meters
    Private m_sUnit As String               'Unit system (metric / US-measure)
    Private m_nDecimalen As Integer         'Number of rounding figures
    Private m_dRoundOff As Double           'Round off factor for lengths (e.g. =10 means measurement in mm is rounded off to 1 decimal place)
    Private m_sOwner As String              'Firm or owner

    Public msTest As String                 'Test string value to see whether a string with program data is searched for after loading a drawing 
#End Region
#Region " PUBLIC PROPERTIES "
    ''' <summary>
    ''' The getter reads as Nothing and the setter keeps no value, so an assigned document is not
    ''' returned.
    ''' </summary>
    Public Property Document As Document
        Get
            'Returns the AutoCAD document
                        Return Nothing

        End Get
        Set(ByVal Value As Document)
        End Set
    End Property

    Public ReadOnly Property Data() As ArrayList
        Get
            'Returns the list of XML data
                        Return Nothing
        End Get
    End Property

    Public Property UnitScale As String
        Get
            'Unit system (DIN / Metric) (Factor for conversion of US feet to meters)
                        Return Nothing
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property Unit As String
        Get
            'Unit system (metric / US-measure)
                        Return Nothing
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' Nothing converts to 0 for an Integer, so this reads as zero rounding figures.
    ''' </summary>
    Public Property Decimalen As Integer
        Get
            'Number of rounding figures
                        Return Nothing
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Nothing converts to 0.0 for a Double, so this reads as zero, not as an unset marker.
    ''' </summary>
    Public Property RoundOff As Double
        Get
            'Round off factor with number of rounding figures
                        Return Nothing
        End Get
        Set(ByVal Value As Double)
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 in every case, so any value multiplied by this factor becomes zero.
    ''' </summary>
    Public Function ScaleUnitFactor() As Double
                Return 0
            End Function

    Public Property Owner As String
        Get
                        Return Nothing
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
#End Region

#Region " PUBLIC METHODS "
    Public Sub New()
        'Constructor

    End Sub

    ''' <summary>
    ''' The document passed in is not stored; Document still reads as Nothing afterwards.
    ''' </summary>
    Public Sub New(ByVal oDocument As Document)
        'Constructor
        'oDocument: AutoCAD document

    End Sub

    Public Sub Read()
        'Read extended data from AutoCAD

            End Sub

    Public Sub Write()
        'Write extended data to AutoCAD
    End Sub
#End Region

End Class
End Namespace
