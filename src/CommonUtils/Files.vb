Imports System.IO
Namespace CommonUtils
''' <summary>
''' Every dialog here returns "" when the user cancels, so callers should test for an empty string
''' rather than Nothing.
''' </summary>
Public Class Files
    ''' <summary>Извиква прозорец за избор на файл с показани всички файлове</summary>
    ''' <remarks></remarks>
    Public Shared Function SelectFile() As String


        SelectFile = SelectFile("All files (*.*)|*.*")

    End Function

    ''' <summary>Извиква прозорец за избор на файл.</summary>
    ''' <param name="sFilter">Стринг, указващ какви разширения да бъдат филтрирани. Пример: "All files (*.*)|*.*"</param>
    ''' <remarks></remarks>
    Public Shared Function SelectFile(ByVal sFilter As String) As String

        Return SelectFile(sFilter, "")

    End Function

    ''' <summary>Извиква прозорец за избор на файл.</summary>
    ''' <param name="sFilter">Стринг, указващ какви разширения да бъдат филтрирани. Пример: "All files (*.*)|*.*"</param>
    ''' <param name="sPath">Стринг, указващ кой да бъде пътят по подразбиране при отварянето на прозореца за избор на файл.</param>
    ''' <remarks></remarks>
    Public Shared Function SelectFile(ByVal sFilter As String, ByVal sPath As String) As String

        Dim sSelectFile As String
        Dim oDialog As OpenFileDialog = New OpenFileDialog

        With oDialog
            ' An empty path opens the dialog in the process's current directory.
            If sPath = "" Then
                .InitialDirectory = Directory.GetCurrentDirectory
            Else
                .InitialDirectory = sPath
            End If
            .Multiselect = False
            ' An empty filter keeps the dialog's default, which shows every file.
            If sFilter <> "" Then .Filter = sFilter
        End With

        If oDialog.ShowDialog = DialogResult.OK Then
            sSelectFile = oDialog.FileName
        Else
            sSelectFile = ""
        End If

        Return sSelectFile

    End Function

    ''' <summary>Извиква прозорец за избор на файл с показани всички файлове</summary>
    ''' <remarks></remarks>
    Public Shared Function NewFile() As String


        NewFile = NewFile("All files (*.*)|*.*")

    End Function

    ''' <summary>Извиква прозорец за избор на файл.</summary>
    ''' <remarks></remarks>
    Public Shared Function NewFile(ByVal sFilter As String) As String

        Return NewFile(sFilter, "")

    End Function

    Public Shared Function NewFile(ByVal sFilter As String, ByVal sPath As String) As String

        Dim sNewFile As String
        Dim oDialog As SaveFileDialog = New SaveFileDialog

        With oDialog
            If sPath = "" Then
                .InitialDirectory = Directory.GetCurrentDirectory
            Else
                .InitialDirectory = sPath
            End If

            ' With both prompts off, picking an existing file returns its name without asking.
            ' Handling the overwrite is left to the caller.
            .OverwritePrompt = False

            .CreatePrompt = False

            If sFilter <> "" Then .Filter = sFilter
        End With

        If oDialog.ShowDialog = DialogResult.OK Then
            sNewFile = oDialog.FileName
        Else
            sNewFile = ""
        End If

        Return sNewFile

    End Function

    Public Shared Function SelectFolder() As String


        ' Starts at the current directory, whereas passing "" keeps the dialog's own default
        ' start.
        SelectFolder = SelectFolder(Directory.GetCurrentDirectory)

    End Function

    ''' <summary>Извиква прозорец за избор на директория.</summary>
    ''' <remarks></remarks>
    Public Shared Function SelectFolder(ByVal sPath As String) As String

        Dim sSelectFolder As String
        Dim oDialog As System.Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog

        With oDialog
            If sPath <> "" Then
                .SelectedPath = sPath
            End If
        End With

        If oDialog.ShowDialog = DialogResult.OK Then
            sSelectFolder = oDialog.SelectedPath
        Else
            sSelectFolder = ""
        End If

        Return sSelectFolder

    End Function

    ''' <summary>Функцията връща списък с файлове, находящи се в даден папка в зависимост от заявден шаблон</summary>
    ''' <data>2010-03-09</data>
    Public Shared Function GetFiles(ByVal sPath As String, ByVal sPattern As String) As String()
        ' Searches only the top folder and returns full paths. A missing folder throws
        ' DirectoryNotFoundException. A pattern with a three-letter extension such as "*.xls" also
        ' matches ".xlsx".
        Return System.IO.Directory.GetFiles(sPath, sPattern)
    End Function

    ''' <summary>Извлича базовото име на файл</summary>
    ''' <data>2010-03-09</data>
    Public Shared Function GetBaseFilename(ByVal sFilename As String) As String
        ' "C:\a\b.dwg" gives "b".
        Return System.IO.Path.GetFileNameWithoutExtension(sFilename)
    End Function
    ''' <summary>Извлича базовия път до файл</summary>
    ''' <data>2012-04-18</data>
    Public Shared Function GetPath(ByVal sFilename As String) As String
        ' "C:\a\b.dwg" gives "C:\a". A bare file name gives "", and a root such as "C:\" gives
        ' Nothing.
        Return System.IO.Path.GetDirectoryName(sFilename)
    End Function

End Class

End Namespace
