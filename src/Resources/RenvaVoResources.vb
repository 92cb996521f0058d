Namespace Global.RenvaVo.Resources
    ''' <summary>
    ''' Paths, file names, keys and defaults shared by Settings, INI and Licence. Being a module, its
    ''' members also answer to the namespace, as in Resources.sMainPath.
    ''' </summary>
    Public Module RenvaVoResources
        ' The folder the library was loaded from (not a shadow copy), where the data files of
        ' src/Resources/Data are copied.
        Public ReadOnly sMainPath As String = IO.Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath) & IO.Path.DirectorySeparatorChar
        ' The menu file named in the factory data file is looked for in this folder.
        Public ReadOnly sModulePath As String = sMainPath
        ' The current AutoCAD profile's key under the product root key, ending in a separator.
        Public Const RegistryPath As String = "Profiles\<<Unnamed Profile>>\"

        Public Const sIniFile_Factory_Data As String = "RenvaVoFactory.xml"
        Public Const sSectionRegistry As String = "Registry"

        Public Const skeyMenuPath As String = "MenuPath"
        Public Const skeyMenuPathDef As String = "RenvaVoMenu.xml"
        Public Const skeyMainMenuName As String = "MainMenuName"
        Public Const skeyMainMenuNameDef As String = "RenvaVo"
        Public Const skeyMainMenuGroup As String = "MainMenuGroup"
        Public Const skeyMainMenuGroupDef As String = "RENVAVO"
        Public Const skeyMainMenuNameFull As String = "MainMenuNameFull"
        Public Const skeyMainMenuNameFullDef As String = "RenvaVo Components"
        Public Const skeyMainMenuVariableName As String = "MainMenuVariable"
        Public Const skeyToolsMenuName As String = "ToolsMenuName"
        Public Const skeyToolsMenuNameDef As String = "RenvaVoTools"
        Public Const skeyToolsMenuGroup As String = "ToolsMenuGroup"
        Public Const skeyToolsMenuGroupDef As String = "RENVAVOTOOLS"
        Public Const skeyToolsMenuNameFull As String = "ToolsMenuNameFull"
        Public Const skeyToolsMenuNameFullDef As String = "RenvaVo Tools"
        Public Const skeyToolsMenuVariableName As String = "ToolsMenuVariable"
        Public Const skeyRenvaVoLisp As String = "RenvaVoLisp"
        Public Const skeyRenvaVoLispDef As String = "RenvaVo.lsp"
        Public Const skeyFontName As String = "FontName"
        Public Const skeyFontNameDef As String = "Standard"
        Public Const skeyFontFile As String = "FontFile"
        Public Const skeyFontFileDef As String = "txt.shx"
        Public Const skeyHelpFile As String = "HelpFile"
        Public Const skeyHelpFileDef As String = "RenvaVo.chm"
        Public Const skeyHelpPath As String = "HelpPath"
        Public Const skeyHelpPathDef As String = "Help"
        Public Const skeyOwner As String = "Owner"
        Public Const skeyOwnerDef As String = ""
        Public Const skeyLastStatusExAllowChangeDef As String = "1"
        Public Const skeySupportPath As String = "SupportPath"
        Public Const skeyLinetypeFiles As String = "LinetypeFiles"
        Public Const skeyBlockFiles As String = "BlockFiles"
        Public Const skeyHatchPatternFiles As String = "HatchPatternFiles"
        Public Const skeyDWPFiles As String = "DWPFiles"

        ' Licence files: common application data, this folder, then the name and an extension.
        Public ReadOnly diskSubDirLic As String = IO.Path.DirectorySeparatorChar & "RenvaVo" & IO.Path.DirectorySeparatorChar
        Public Const stagNameDefault As String = "STAGbuilder"
        Public Const stagNameDefaultLic As String = "STAGbuilderLic"
    End Module
End Namespace
