Imports System.Drawing.Drawing2D

Namespace Controls
    ''' <summary>
    ''' Class om een lijntype te kunnen gebruiken in de DropDownListBox
    ''' include Image
    ''' </summary>
    Public Class LineTypeMember

        Private _sFile As String
        Private _sLinetype As String
        Private _sDescription As String
        Private _lIndex As Long
        Private _bmpLijntype As Bitmap


        Public ReadOnly Property File() As String
            Get
                Return _sFile
            End Get
        End Property

        Public Property Naam() As String
            Get
                Return _sLinetype
            End Get
            Set(ByVal Value As String)
                _sLinetype = Value
            End Set
        End Property

        Public Property Omschrijving() As String
            Get
                Return _sDescription
            End Get
            Set(ByVal Value As String)
                _sDescription = Value
            End Set
        End Property

        Public Property Index() As Long
            Get
                Return _lIndex
            End Get
            Set(ByVal value As Long)
                _lIndex = value
            End Set
        End Property

        Public ReadOnly Property Bitmap() As Bitmap
            Get
                Return _bmpLijntype
            End Get
        End Property

        ''' <summary>
        ''' Bitmap is lWidth x lHeight: the picture in sFile scaled, or blank where there is no such
        ''' file. The path decides the rest. For "rel\7", File is "7", Naam is "Relative" and
        ''' Omschrijving is "Lijn  - 07". Index is left at 0 here.
        ''' </summary>
        Public Sub New(ByVal sFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer)

            Dim sDirectory As String
            Dim aSegments As Array
            Dim lineIndex As Integer

            If System.IO.File.Exists(sFile) Then
                Using picture As Image = Image.FromFile(sFile)
                    _bmpLijntype = New Bitmap(picture, lWidth, lHeight)
                End Using
            Else
                _bmpLijntype = New Bitmap(lWidth, lHeight)
            End If
            sDirectory = (System.IO.Path.GetDirectoryName(sFile))
            _sFile = Trim(Replace(sFile, Trim(sDirectory) & "\", ""))
            aSegments = Split(sFile, "\")
            ' A path with more than two segments returns early and leaves Naam and Omschrijving as
            ' Nothing.
            If aSegments.Length > 2 Then
                Return
            End If
            ' The match is case-sensitive. Any other prefix leaves Naam as Nothing and
            ' Omschrijving as "Lijn".
            Select Case CStr(aSegments.GetValue(0))
                Case "abs"
                    _sLinetype = "Absolute"
                Case "rel"
                    _sLinetype = "Relative"
            End Select
            If _sLinetype = "Relative" Then
                ' The second segment must be an integer, otherwise CInt throws. A bare "rel" has
                ' no second segment, so GetValue throws.
                lineIndex = CInt(CStr(aSegments.GetValue(1)))
                ' D2 pads to at least two digits: 7 becomes "07" and 123 stays "123".
                _sDescription = "Lijn " & " - " & lineIndex.ToString("D2")
            Else
                _sDescription = "Lijn"
            End If

        End Sub

    End Class
End Namespace
