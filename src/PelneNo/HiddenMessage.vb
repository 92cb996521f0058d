' Keeps a per-id record of a dialog's title, category, application, result and choice in one XML
' list that all instances share, and writes that list to a file in the common application data
' folder. The shared constructor runs before any instance and either loads the list from disk or
' starts an empty HiddenDialogs root. The instance constructor fills the fields from a matching
' entry if one exists. Callers then change Result or Choice and call Save, which updates or
' appends the entry and rewrites the whole file.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq
Imports RenvaVo.Components.PelneNo

Namespace PelneNo

Public Class HiddenMessage

    Private m_sID As String
    Private m_sTitle As String = ""
    Private m_sCategory As String = ""
    Private m_sApplication As String = ""
    ''' <summary>
    ''' After Load this holds -1 for "T" or 0 for anything else; Save writes "T" for any nonzero
    ''' value, so 1 and -1 both store as "T".
    ''' </summary>
    Private m_iResult As Integer
    Private m_iChoice As Integer

    Public Property Id As String
        Get
            Return m_sID
        End Get
        Set(ByVal value As String)
            m_sID = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return m_sTitle
        End Get
        Set(ByVal value As String)
            m_sTitle = value
        End Set
    End Property

    Public Property Category As String
        Get
            Return m_sCategory
        End Get
        Set(ByVal value As String)
            m_sCategory = value
        End Set
    End Property

    Public ReadOnly Property Application As String
        Get
            Return m_sApplication
        End Get
    End Property

    Public Property Result As Integer
        Get
            Return m_iResult
        End Get
        Set(ByVal value As Integer)
            m_iResult = value
        End Set
    End Property

    Public ReadOnly Property Present As Boolean
        Get
            ' Returns True whether or not an entry for this id exists.
            Return True
        End Get
    End Property

    Public Property Choice As Integer
        Get
            Return m_iChoice
        End Get
        Set(ByVal value As Integer)
            m_iChoice = value
        End Set
    End Property

#Region "Constructor"

    '---------------------------
    Public Sub New(ByVal sID As String)

        ' An id not yet in the list starts a new entry, which Save adds to the list.
        m_sID = sID
        ' The match compares the id attribute as a string, so ids differing only in case are
        ' separate entries.
        If m_elHiddenMessages.Elements.Any(Function(el) el.@id = sID) Then Load(sID)
    End Sub

#End Region

#Region "Destructor"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Set once by the shared constructor, from the file or as an empty HiddenDialogs root. Save
    ''' changes this element and writes it to m_sFullPath.
    ''' </summary>
    Private Shared m_elHiddenMessages As XElement
    Private Shared m_sFullPath As String

    '---------------------------
    Public Sub Load(ByVal sID As String)
        Dim elHiddenDialog As XElement
        Dim sResult As String
        Dim sChoice As String

        On Error GoTo ErrorHandler

        ' FindHiddenDialog throws when no entry matches, and a missing attribute below throws when
        ' its Value is read; both cases reach ErrorHandler.
        elHiddenDialog = FindHiddenDialog(sID)

        m_sID = elHiddenDialog.Attribute("id").Value
        m_sTitle = elHiddenDialog.Attribute("title").Value
        m_sCategory = elHiddenDialog.Attribute("category").Value
        m_sApplication = elHiddenDialog.Attribute("application").Value

        ' Load up result and choice
        sResult = elHiddenDialog.Attribute("result").Value
        sChoice = elHiddenDialog.Attribute("choice").Value

        If sResult = "T" Then
            ' Assigning the Boolean True to an Integer stores -1, so "T" loads as -1 and "F" or
            ' any other text, such as "t", loads as 0.
            m_iResult = True
        Else
            m_iResult = False
        End If

        If sChoice = "T" Then
            m_iChoice = True
        Else
            m_iChoice = False
        End If

        Exit Sub

ErrorHandler:
        Err.Raise(-1, "Setting new hidden dialog", "This has not been previously set.")

    End Sub

    ' The query stands apart from Load, because On Error is not allowed beside a query.
    Private Shared Function FindHiddenDialog(ByVal sID As String) As XElement
        ' First throws when nothing matches, and an element without an id attribute throws when
        ' its Value is read.
        Return (From el In m_elHiddenMessages.Elements _
                Where el.Attribute("id").Value = sID _
                Select el).First
    End Function

    '---------------------------
    Public Sub Save()
        Dim bFound As Boolean
        Dim elHiddenDialog As XElement
        Dim elNewHiddenDialog As XElement

        On Error GoTo ErrorHandler

        bFound = False
        For Each elHiddenDialog In m_elHiddenMessages.Elements
            ' Only the first entry with this id is changed, and only its result and choice; title,
            ' category and application keep their stored values.
            If elHiddenDialog.Attribute("id").Value = m_sID Then
                elHiddenDialog.Attribute("result").Value = If(m_iResult <> 0, "T", "F")
                elHiddenDialog.Attribute("choice").Value = If(m_iChoice <> 0, "T", "F")
                bFound = True
                Exit For
            End If
        Next

        If Not bFound Then
            elNewHiddenDialog = New XElement("HiddenDialog")
            elNewHiddenDialog.Add(New XAttribute("id", m_sID))
            elNewHiddenDialog.Add(New XAttribute("title", m_sTitle))
            elNewHiddenDialog.Add(New XAttribute("category", m_sCategory))
            ' Application can be set only by Load, so an entry created without a prior Load stores
            ' the initial empty string here.
            elNewHiddenDialog.Add(New XAttribute("application", m_sApplication))
            elNewHiddenDialog.Add(New XAttribute("result", If(m_iResult <> 0, "T", "F")))
            elNewHiddenDialog.Add(New XAttribute("choice", If(m_iChoice <> 0, "T", "F")))
            m_elHiddenMessages.Add(elNewHiddenDialog)
        End If
        ' The whole list is written each time, so changes made earlier through other instances are
        ' saved as well.
        m_elHiddenMessages.Save(m_sFullPath)

        Exit Sub

ErrorHandler:
        Err.Raise(-1, "Setting new hidden dialog", "This has not been previously set.")

    End Sub

#End Region

#Region "Helper Methods"

    '---------------------------
    Shared Sub New()
        Dim sDirectory As String
        Dim sFullPath As String
        Dim sSubFolder As String

        sDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        sSubFolder = "\RenvaVo"

        sDirectory = sDirectory + sSubFolder

        sFullPath = System.IO.Path.Combine(sDirectory, "HiddenMessages.XML")
        ' Set before the existence checks, so when no file is found anywhere Save writes to this
        ' folder path.
        m_sFullPath = sFullPath

        If Not System.IO.File.Exists(sFullPath) Then
            ' Second location tried only when the file is missing from the special folder path.
            sFullPath = "C:\ProgramData\RenvaVo\HiddenMessages.XML"
        End If


        ' With no file in either place, the folder is created and the list starts empty, but no
        ' file is written here; Save writes it in that folder.
        If Not System.IO.File.Exists(sFullPath) Then
            System.IO.Directory.CreateDirectory(sDirectory)
            CreateEmptyList()

        Else
            m_elHiddenMessages = XElement.Load(sFullPath)
            ' When the file was found at the second location, later saves go back to that file.
            m_sFullPath = sFullPath
        End If

    End Sub

    Private Shared Sub CreateEmptyList()
        Dim uDoc As XmlDocument
        Dim uEl As XmlElement


        uDoc = New XmlDocument
        uEl = uDoc.CreateElement("HiddenDialogs")
        uDoc.AppendChild(uEl)

        ' The list is built through XmlDocument and then parsed, giving an XElement root named
        ' HiddenDialogs with no children.
        m_elHiddenMessages = XElement.Parse(uEl.OuterXml)


    End Sub

#End Region


End Class

End Namespace
