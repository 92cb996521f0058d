Option Strict On
Option Explicit On

Namespace CommonUtils

    ''' <summary>
    ''' Plain record of an object ID, a code and optional data text.
    ''' </summary>
    Public Class ObjectRec
        Public lObjectID As Long
        Public sCode As String
        Public sData As String

        ''' <summary>
        ''' Leaves sData as Nothing, not an empty string.
        ''' </summary>
        Public Sub New(ByVal _lId As Long, ByVal _sCode As String)
            lObjectID = _lId
            sCode = _sCode
        End Sub

        Public Sub New(ByVal _lId As Long, ByVal _sCode As String, ByVal _sData As String)
            lObjectID = _lId
            sCode = _sCode
            sData = _sData
        End Sub
    End Class

End Namespace
