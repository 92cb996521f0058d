' Shared helpers for an AutoCAD add-in: fixed version and licence values, a release check,
' registering an application name in a drawing, and ways to send commands and read or write
' AutoCAD environment values. ValidAutoCADRelease reads its values through GetAcadStringvariable,
' and acedPostCommand asks Is64 which native declaration to call. StagSendCommandAsync passes its
' arguments to StagSendCommand on the active form's thread, which queues its strings to the active
' document in a fixed order.
Imports System.Runtime.InteropServices

Namespace PelneNo
    Public NotInheritable Class Utils

        'STAG version
        Private Shared lsVersion As String = "7.4.3.1"
        Private Shared lsCopyrightString As String = "Contoso (2008-2018)"
        Private Shared colLicences As Licence = Nothing

        Public Shared ReadOnly Property Version() As String
            Get
                Return lsVersion
            End Get
        End Property

        Public Shared ReadOnly Property Licence() As Licence
            Get
                Return colLicences
            End Get
        End Property

        ''' <summary>
        ''' Returns True for every eStagFunction value, so no caller is refused.
        ''' </summary>
        Public Shared Function GetLicenseAllowed(ByVal eFunction As eStagFunction) As Boolean

            Return True

        End Function

        ''' <summary>
        ''' Starts as True and turns False only when the product value equals "AutoCAD" and acadver
        ''' is none of the listed values; any other product keeps True.
        ''' </summary>
        Public Shared Function ValidAutoCADRelease() As Boolean
            ValidAutoCADRelease = True

            If (PelneNo.Utils.GetAcadStringvariable("product") IsNot vbNullString) Then
                If (PelneNo.Utils.GetAcadStringvariable("product") = "AutoCAD") Then
                    Select Case PelneNo.Utils.GetAcadStringvariable("acadver")
                        Case "20.0", "20.1", "21.0", "21.1", "22.0", "22.1", "23.0", "23.1"
                        Case Else
                            ValidAutoCADRelease = False
                    End Select
                End If
            End If
        End Function

        ' Register an application with AutoCAD using a provided simple string
        '
        Public Shared Sub RegisterApp(ByVal sAppName As String)
            RegisterApp(sAppName, Nothing)
        End Sub

        ''' <summary>
        ''' Falls back to the active document when none is passed, and returns False if there is
        ''' still none. Otherwise it returns True whether the name was added or was already in the
        ''' table.
        ''' </summary>
        Public Shared Function RegisterApp(ByVal sAppName As String, ByVal cAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            RegisterApp = False
            If cAcadDoc Is Nothing Then cAcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If cAcadDoc Is Nothing Then Exit Function
            Using docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = cAcadDoc.LockDocument()
                Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = cAcadDoc.Database.TransactionManager.StartTransaction()
                    Dim regAppTbl As Autodesk.AutoCAD.DatabaseServices.RegAppTable = DirectCast(tr.GetObject(cAcadDoc.Database.RegAppTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.RegAppTable)

                    If Not regAppTbl.Has(sAppName) Then
                        ' The table is opened for read and upgraded only when a record must be
                        ' added, so an already registered name causes no write.
                        regAppTbl.UpgradeOpen()

                        Dim regAppTblRcd As Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord = New Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord()
                        regAppTblRcd.Name = sAppName
                        regAppTbl.Add(regAppTblRcd)
                        tr.AddNewlyCreatedDBObject(regAppTblRcd, True)
                    End If
                    tr.Commit()
                End Using
            End Using
            RegisterApp = True
        End Function


        Public Shared ReadOnly Property Is64() As Boolean
            Get
                ' Pointer size is 4 bytes in a 32-bit process and 8 in a 64-bit one; any other
                ' size yields False.
                Select Case System.Runtime.InteropServices.Marshal.SizeOf(GetType(System.IntPtr)).ToString
                    Case "4"
                        Return False
                    Case "8"
                        Return True
                End Select
                Return False
            End Get
        End Property

        <DllImport("user32.dll", EntryPoint:="SetFocus")> Public Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr

        End Function

        'add headers so that it will work on both 64 and 32 bit Autocad
        <DllImport("accore.dll", CharSet:=CharSet.Unicode, EntryPoint:="?acedPostCommand@@YAHPB_W@Z")> Public Shared Function acedPostCommand_R18_32(ByVal cmd As String) As Boolean

        End Function
        <DllImport("accore.dll", CharSet:=CharSet.Unicode, EntryPoint:="?acedPostCommand@@YAHPEB_W@Z")> Public Shared Function acedPostCommand_R18_64(ByVal cmd As String) As Boolean

        End Function


        ''' <summary>
        ''' Picks the native declaration by process bitness: when Is64 is True the _R18_64
        ''' declaration is called, otherwise the _R18_32 one.
        ''' </summary>
        Public Shared Function acedPostCommand(ByVal cmd As String) As Boolean
            If Is64 Then

                Return acedPostCommand_R18_64(cmd)
            Else
                Return acedPostCommand_R18_32(cmd)
            End If
        End Function


        Shared Sub StagSendCommand(ByVal sCommand As String, ByVal bDisableCmdEcho As Boolean, ByVal bDisableFiledia As Boolean)

            Dim sgPreviousCmdEcho As String

            ' Example: with CMDECHO at 1 and bDisableCmdEcho True, three strings are queued:
            ' cancel and set CMDECHO to 0, the command, then set CMDECHO back to 1. With CMDECHO
            ' at 0, only the command and a setvar back to 0 are queued.
            sgPreviousCmdEcho = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CMDECHO")
            If (sgPreviousCmdEcho = "1" And bDisableCmdEcho) Then
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("^C^C (setvar ""CMDECHO"" 0) ", False, False, False)
            End If

            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(sCommand, False, False, False)

            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("(setvar ""CMDECHO"" " & sgPreviousCmdEcho & ") ", False, False, False)
        End Sub


        'submission of commands is executed on a background thread so add a Synchronization
        <System.Diagnostics.DebuggerStepThrough()>
        Public Shared Sub StagSendCommandAsync(ByVal ParamArray parameter() As Object)
            ' Invoke runs StagSendCommand on the thread that owns the active form, so parameter
            ' must hold a String and two Booleans in that order.
            System.Windows.Forms.Form.ActiveForm.Invoke(New Action(Of String, Boolean, Boolean) _
                (AddressOf Utils.StagSendCommand), parameter)
        End Sub


        <DllImport("accore.dll", EntryPoint:="acedGetEnv", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedGetEnv(
                                            ByVal sName As String,
                                            ByVal sbValue As System.Text.StringBuilder) As Integer

        End Function

        Public Shared Function GetAcadStringvariable(ByVal sVariable As String) As String

            ' acedGetEnv writes into this 255-capacity buffer and its Integer result is ignored,
            ' so the function returns whatever text the buffer holds afterwards.
            Dim sb As New System.Text.StringBuilder(255)
            ' Concatenating with "" turns a Nothing name into a String before the native call.
            acedGetEnv("" & sVariable & "", sb)
            GetAcadStringvariable = sb.ToString
        End Function

        <DllImport("accore.dll", EntryPoint:="acedSetEnv", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedSetEnv(
                                            ByVal sName As String,
                                            ByVal sValue As String) As Integer

        End Function
        Public Shared Function GetEnvironmentVariable(ByVal var As String) As String
            ' Reads the value the same way as GetAcadStringvariable, but with a 1024-character
            ' buffer, and also writes the value to the console.
            Dim sb As New System.Text.StringBuilder(1024)
            acedGetEnv("" & var & "", sb)
            GetEnvironmentVariable = sb.ToString
            Console.WriteLine(GetEnvironmentVariable)
        End Function
        Public Shared Sub SetEnvironmentVariable(ByVal var As String, ByVal val As String)
            ' Both arguments go through the same concatenation, so Nothing reaches acedSetEnv as a
            ' String; the native result is ignored.
            acedSetEnv("" & var & "", "" & val & "")
        End Sub

        Public Shared Function GetDefaultBrowser() As String
            GetDefaultBrowser = "IExplore.exe"
        End Function

    End Class
End Namespace
