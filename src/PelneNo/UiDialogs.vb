Imports System.Runtime.InteropServices

Namespace Global.RenvaVo.UiHandler
''' <summary>
''' The active document and the errors the library raises to its callers.
''' </summary>
Public NotInheritable Class UiDialogs
    Public Enum COMTypeConstants As Integer
        ' E_INVALIDARG
        COMERR_INVALID_INPUT = &H80070057
    End Enum

    Public Shared ReadOnly Property Currentdocument As Autodesk.AutoCAD.ApplicationServices.Document
        Get
            Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        End Get
    End Property

    ''' <summary>
    ''' Throws a COMException carrying sMessage and the code as its HRESULT.
    ''' </summary>
    Public Shared Sub ThrowException(ByVal nCode As COMTypeConstants, ByVal sMessage As String)
        Throw New COMException(sMessage, nCode)
    End Sub
End Class
End Namespace

Namespace Common
''' <summary>
''' Text for the user on the active document's command line.
''' </summary>
Public NotInheritable Class Message
    Public Shared Sub Show(ByVal sText As String)
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(sText)
    End Sub
End Class
End Namespace

''' <summary>
''' A function of the product that a licence can allow.
''' </summary>
Public Enum eStagFunction
    None = 0
End Enum
