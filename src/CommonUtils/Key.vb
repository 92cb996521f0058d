Option Strict On
Option Explicit On

Imports RenvaVo.Components.CommonUtils

Namespace CommonUtils

    ''' <summary>
    ''' Identifies an item by a code, a numeric ID and a database name. It can be built from the
    ''' parts or parsed from a bracketed string, and ToString encrypts the same bracketed layout.
    ''' </summary>
    Public Class Key
        Public msCode As String
        Public mlID As Long
        Public msDatabase As String


        Property ap() As String
            Get
                Return msDatabase
            End Get
            Set(ByVal Value As String)
                msDatabase = Value
            End Set
        End Property

        ''' <summary>
        ''' Requires exactly a two-character code and a positive ID, so a Key built from an empty
        ''' string is never valid.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return msCode.Length = 2 AndAlso mlID > 0
            End Get
        End Property

        Public Sub New(ByVal sCode As String, ByVal lID As Long, ByVal sDatabase As String)
            Me.msCode = sCode
            Me.mlID = lID
            Me.msDatabase = sDatabase
        End Sub

        ''' <summary>
        ''' Parses "[code][id][database]" by cutting the string at each bracket. For
        ''' "[ab][42][xyz]", the code is "ab", the ID 42 and the database "xyz". The string must
        ''' start with "[", because the code is read from index 1. A missing "]" gives a negative
        ''' length and Substring throws. A non-numeric ID makes CLng throw.
        ''' </summary>
        Public Sub New(ByVal sKey As String)
            ' Pass in an actual key
            ' Expect string to be one of the following MINIMUM formats - will look a lot more consistent when encrypted!
            ' [][x][123]          - structure descriptor
            ' [][xx][123][abc]    - component descriptor
            ' [][abcde][123]      - database descriptor

            Dim iA As Integer

            If Len(sKey) > 0 Then
                iA = sKey.IndexOf("]")
                msCode = sKey.Substring(1, iA - 1)

                sKey = sKey.Remove(0, iA + 1)

                iA = sKey.IndexOf("[")
                sKey = sKey.Remove(0, iA + 1)
                iA = sKey.IndexOf("]")
                mlID = CLng(sKey.Substring(0, iA))

                sKey = sKey.Remove(0, iA + 1)
                ' The database group is optional. Without it, "[ab][42]" leaves msDatabase empty.
                If sKey.Length > 0 Then
                    iA = sKey.IndexOf("[")
                    sKey = sKey.Remove(0, iA + 1)

                    iA = sKey.IndexOf("]")
                    msDatabase = sKey.Substring(0, iA)
                Else
                    msDatabase = ""
                End If
            Else
                ' Len returns 0 for Nothing too, so both null and empty keys end up in this
                ' cleared state.
                msCode = ""
                mlID = 0
                msDatabase = ""

            End If
        End Sub

        ' Codes no multi layer, no ANV etc
        Public Overrides Function ToString() As String
            ' Builds the same bracket layout the string constructor parses, then encrypts it.
            Return Encryption.Encrypt("[" & msCode & "][" & CStr(mlID) & "][" & msDatabase & "]")
        End Function

        ''' <summary>
        ''' Leaves the same state as constructing from an empty string.
        ''' </summary>
        Public Sub Clear()
            msCode = ""
            mlID = 0
            msDatabase = ""
        End Sub

    End Class

End Namespace
