' Holds the add-in's settings in shared fields and exposes them through shared properties. The
' values come from two INI files, read in a fixed order: Load opens the factory data file under
' MainPath to learn the relative menu INI path, then reads menu, LISP, font, help and owner values
' from that second file under ModulePath, and finally hands the same reader to SetSupportFiles to
' build the combined search path. Until Load has run past its file check, every field except the
' three path fields stays Nothing. The class also wraps a text style lookup through GetSymbol and
' reads and writes values under the current profile's registry key.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Text
Imports System.IO
Imports Autodesk.AutoCAD
Imports RenvaVo.Resources
Imports Microsoft.Win32

Namespace PelneNo
	Public Class Settings

		''' <summary>
		''' These three are set once, when the class is first used, and every later path is made by
		''' plain concatenation onto them, so no separator is ever inserted between a base path and
		''' the relative part.
		''' </summary>
		Private Shared sMainPath As String = Resources.sMainPath
        Private Shared sModulePath As String = Resources.sModulePath
        Private Shared RegistryPath As String = Resources.RegistryPath

        ''' <summary>
        ''' After SetSupportFiles runs, sSupportPath no longer holds only its own INI value but the
        ''' semicolon-joined list of all five paths.
        ''' </summary>
        Private Shared sSupportPath, sLinetypePath, sBlockPath, sHatchPatternPath, sDWPPath As String
        Private Shared sMenuPath, sMainMenuName, sMainMenuGroup, sMainMenuNameFull, sMainMenuVariable As String
        Private Shared sToolsMenuName, sToolsMenuGroup, sToolsMenuNameFull, sToolsMenuVariable As String
        Private Shared sFontName, sFontFile As String
        Private Shared sTextStyleName As String
        Private Shared sHelpPath, sHelpFile As String
        Private Shared sRenvaVoLisp, sOwner As String
        Private Shared sLastSelectedHatchFolder, sLastSelectedBlockFolder, sLastSelectedFolder, sLastStatusEx As String

		Public Shared Sub Load()
            ' A missing factory file ends Load silently. Fields keep Nothing on a first call, or
            ' their earlier values on a repeated call, so callers cannot tell a skipped load from
            ' a successful one.
            If Not File.Exists(MainPath & RenvaVoResources.sIniFile_Factory_Data) Then Exit Sub
            Dim cIni As New INI(MainPath & RenvaVoResources.sIniFile_Factory_Data)

            ' The menu path read here is relative and is appended to ModulePath on the next line.
            sMenuPath = cIni.GetValue(RenvaVoResources.sSectionRegistry, RenvaVoResources.skeyMenuPath, RenvaVoResources.skeyMenuPathDef)
			' The reader is replaced, so every read from here on, including those in
			' SetSupportFiles, comes from the menu INI and not from the factory file.
			cIni = New INI(ModulePath & sMenuPath)

            ' Each lookup uses the same resource string as both section and key, and falls back to
            ' the matching Def resource when the entry is absent.
            sMainMenuName = cIni.GetValue(RenvaVoResources.skeyMainMenuName, RenvaVoResources.skeyMainMenuName, RenvaVoResources.skeyMainMenuNameDef)
            sMainMenuGroup = cIni.GetValue(RenvaVoResources.skeyMainMenuGroup, RenvaVoResources.skeyMainMenuGroup, RenvaVoResources.skeyMainMenuGroupDef)
            sMainMenuNameFull = cIni.GetValue(RenvaVoResources.skeyMainMenuNameFull, RenvaVoResources.skeyMainMenuNameFull, RenvaVoResources.skeyMainMenuNameFullDef)
            ' The variable name is a fixed prefix followed by the menu name: with a prefix "P" and
            ' a menu name "Main", the result is "PMain".
            sMainMenuVariable = RenvaVoResources.skeyMainMenuVariableName & sMainMenuName

            sToolsMenuName = cIni.GetValue(RenvaVoResources.skeyToolsMenuName, RenvaVoResources.skeyToolsMenuName, RenvaVoResources.skeyToolsMenuNameDef)
            sToolsMenuGroup = cIni.GetValue(RenvaVoResources.skeyToolsMenuGroup, RenvaVoResources.skeyToolsMenuGroup, RenvaVoResources.skeyToolsMenuGroupDef)
            sToolsMenuNameFull = cIni.GetValue(RenvaVoResources.skeyToolsMenuNameFull, RenvaVoResources.skeyToolsMenuNameFull, RenvaVoResources.skeyToolsMenuNameFullDef)
            sToolsMenuVariable = RenvaVoResources.skeyToolsMenuVariableName & sToolsMenuName

            sRenvaVoLisp = cIni.GetValue(RenvaVoResources.skeyRenvaVoLisp, RenvaVoResources.skeyRenvaVoLisp, RenvaVoResources.skeyRenvaVoLispDef)

            sFontName = cIni.GetValue(RenvaVoResources.skeyFontName, RenvaVoResources.skeyFontName, RenvaVoResources.skeyFontNameDef)
            sFontFile = cIni.GetValue(RenvaVoResources.skeyFontFile, RenvaVoResources.skeyFontFile, RenvaVoResources.skeyFontFileDef)
            ' The text style takes the font's name, so the parameterless GetTextStyle looks up a
            ' style named after the font.
            sTextStyleName = sFontName

            sHelpFile = cIni.GetValue(RenvaVoResources.skeyHelpFile, RenvaVoResources.skeyHelpFile, RenvaVoResources.skeyHelpFileDef)
            ' Only the help folder is rooted at MainPath; HelpFile is kept as read, so callers
            ' join the two themselves.
            sHelpPath = MainPath & cIni.GetValue(RenvaVoResources.skeyHelpPath, RenvaVoResources.skeyHelpPath, RenvaVoResources.skeyHelpPathDef)

            sOwner = cIni.GetValue(RenvaVoResources.skeyOwner, RenvaVoResources.skeyOwner, RenvaVoResources.skeyOwnerDef)

            ' The three folder memories and the status value are reset on every successful Load,
            ' discarding any choices made earlier in the session.
            sLastSelectedHatchFolder = ";"
            sLastSelectedBlockFolder = ";"
            sLastSelectedFolder = ";"
            sLastStatusEx = RenvaVoResources.skeyLastStatusExAllowChangeDef

            ' This must come last, after cIni points at the menu INI.
            SetSupportFiles(cIni)
        End Sub

        ''' <summary>
        ''' Each call overwrites all five path fields, so it can be called again with another reader
        ''' to rebuild the search path. Every key defaults to an empty string.
        ''' </summary>
        Public Shared Sub SetSupportFiles(cIni As INI)
            sSupportPath = cIni.GetValue(RenvaVoResources.skeySupportPath, RenvaVoResources.skeySupportPath, String.Empty)
            sLinetypePath = cIni.GetValue(RenvaVoResources.skeyLinetypeFiles, RenvaVoResources.skeyLinetypeFiles, String.Empty)
            sBlockPath = cIni.GetValue(RenvaVoResources.skeyBlockFiles, RenvaVoResources.skeyBlockFiles, String.Empty)
            sHatchPatternPath = cIni.GetValue(RenvaVoResources.skeyHatchPatternFiles, RenvaVoResources.skeyHatchPatternFiles, String.Empty)
            sDWPPath = cIni.GetValue(RenvaVoResources.skeyDWPFiles, RenvaVoResources.skeyDWPFiles, String.Empty)

            ' Empty values still add their separator: support "A", linetype "B" and the rest empty
            ' give "A;B;;;".
            sSupportPath &= ";" & sLinetypePath & ";" & sBlockPath & ";" & sHatchPatternPath & ";" & sDWPPath
        End Sub

        Public Shared ReadOnly Property MainPath() As String
            Get
                Return sMainPath
            End Get
        End Property

        Public Shared ReadOnly Property ModulePath() As String
            Get
                Return sModulePath
            End Get
        End Property

        Public Shared ReadOnly Property SupportPath() As String
            Get
                Return sSupportPath
            End Get
        End Property

        Public Shared ReadOnly Property LinetypePath() As String
            Get
                Return sLinetypePath
            End Get
        End Property

        Public Shared ReadOnly Property BlockPath() As String
            Get
                Return sBlockPath
            End Get
        End Property

        Public Shared ReadOnly Property HatchPatternPath() As String
            Get
                Return sHatchPatternPath
            End Get
        End Property

        Public Shared ReadOnly Property DWPPath() As String
            Get
                Return sDWPPath
            End Get
        End Property

        Public Shared ReadOnly Property MenuPath() As String
            Get
                Return sMenuPath
            End Get
        End Property

        Public Shared ReadOnly Property MainMenuName() As String
            Get
                Return sMainMenuName
            End Get
        End Property

        Public Shared ReadOnly Property MainMenuGroup() As String
            Get
                Return sMainMenuGroup
            End Get
        End Property

        Public Shared ReadOnly Property MainMenuNameFull() As String
            Get
                Return sMainMenuNameFull
            End Get
        End Property

        Public Shared ReadOnly Property MainMenuVariable() As String
            Get
                Return sMainMenuVariable
            End Get
        End Property

        Public Shared ReadOnly Property ToolsMenuName() As String
            Get
                Return sToolsMenuName
            End Get
        End Property

        Public Shared ReadOnly Property ToolsMenuGroup() As String
            Get
                Return sToolsMenuGroup
            End Get
        End Property

        Public Shared ReadOnly Property ToolsMenuNameFull() As String
            Get
                Return sToolsMenuNameFull
            End Get
        End Property

        Public Shared ReadOnly Property ToolsMenuVariable() As String
            Get
                Return sToolsMenuVariable
            End Get
        End Property

        Public Shared ReadOnly Property FontName() As String
            Get
                Return sFontName
            End Get
        End Property

        Public Shared ReadOnly Property FontFile() As String
            Get
                Return sFontFile
            End Get
        End Property

        Public Shared ReadOnly Property TextStyleName() As String
            Get
                Return sTextStyleName
            End Get
        End Property

        Public Shared ReadOnly Property HelpPath() As String
            Get
                Return sHelpPath
            End Get
        End Property

        Public Shared ReadOnly Property HelpFile() As String
            Get
                Return sHelpFile
            End Get
        End Property

        Public Shared ReadOnly Property RenvaVoLisp() As String
            Get
                Return sRenvaVoLisp
            End Get
        End Property

        Public Shared ReadOnly Property Owner() As String
            Get
                Return sOwner
            End Get
        End Property

        ''' <summary>
        ''' The folder properties store whatever is assigned, with no check, and start as ";" after
        ''' Load.
        ''' </summary>
        Public Shared Property LastSelectedHatchFolder() As String
            Get
                Return sLastSelectedHatchFolder
            End Get
            Set(ByVal sFolderName As String)
                sLastSelectedHatchFolder = sFolderName
            End Set
        End Property

        Public Shared Property LastSelectedBlockFolder() As String
            Get
                Return sLastSelectedBlockFolder
            End Get
            Set(ByVal sFolderName As String)
                sLastSelectedBlockFolder = sFolderName
            End Set
        End Property

        Public Shared Property LastSelectedFolder() As String
            Get
                Return sLastSelectedFolder
            End Get
            Set(ByVal sFolderName As String)
                sLastSelectedFolder = sFolderName
            End Set
        End Property

        Public Shared Property LastStatusEx() As String
            Get
                Return sLastStatusEx
            End Get
            Set(ByVal sValue As String)
                sLastStatusEx = sValue
            End Set
        End Property

        ''' <summary>
        ''' Before Load this passes Nothing as the style name.
        ''' </summary>
        Public Shared Function GetTextStyle() As ObjectId
			Return GetTextStyle(sTextStyleName)
		End Function
		Public Shared Function GetTextStyle(ByRef sTextStyle As String) As ObjectId
			Dim iResult As Integer
			Dim aTextStyle As ObjectId

			' The status in iResult is not examined, so the method returns whatever aTextStyle
			' holds after the call; callers should compare the result with ObjectId.Null before
			' using it.
			iResult = GetSymbol(Nothing, TagTextStyles, sTextStyle, aTextStyle)

			Return aTextStyle
		End Function

		Public Shared Function GetCurrentProfileOptionsRegistryValue(ByVal sSubFolder As String, ByVal sEntry As String) As String
			' The entry is read under RegistryPath joined directly with sSubFolder, and an absent
			' entry yields String.Empty through the default argument of GetValue.
			GetCurrentProfileOptionsRegistryValue = GetAutocadHKCUReadOnlyFolder(RegistryPath & sSubFolder).GetValue(sEntry, String.Empty)
		End Function

		Public Shared Function SetCurrentProfileOptionsRegistryValue(ByVal sSubFolder As String, ByVal sEntry As String, ByVal sValue As String, ByVal rvKind As Microsoft.Win32.RegistryValueKind) As Boolean
			' The result is True whenever the method returns; a failure inside SetValue surfaces
			' as an exception, not as False.
			SetCurrentProfileOptionsRegistryValue = True
			GetAutocadHKCUReadWriteSubFolder(RegistryPath & sSubFolder).SetValue(sEntry, sValue, rvKind)
		End Function
	End Class
End Namespace
