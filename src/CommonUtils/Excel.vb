' Wraps a late-bound Excel application object started through COM by its ProgID, held in
' f_objExcel and exposed as ExcelObject. The parameterless constructor starts Excel at once; the
' Boolean one does so only when passed True, and ExcelObject stays Nothing until GetExcel is
' called.
Option Explicit On
Imports System.Runtime.InteropServices

Namespace CommonUtils
Public Class Excel
#Region "Declarations"
    Private f_objExcel As Object
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" ( _
        ByVal hwnd As Integer, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal lParam As Integer _
        ) As Integer
#End Region


    ReadOnly Property ExcelObject() As Object
        Get
            Return f_objExcel
        End Get
    End Property
    Public Sub New()
        GetExcel()
    End Sub
    Public Sub New(ByVal bGetExcel As Boolean)
        If bGetExcel Then GetExcel()
    End Sub
    Public Sub Quit()

    End Sub
     ''' <summary>Starts the Excel application and keeps it as ExcelObject.</summary>
     Public Function GetExcel() As Object
         ' Each call starts a new instance and replaces the reference held before.
         f_objExcel = CreateObject("Excel.Application")
         Return f_objExcel
     End Function
End Class

End Namespace
