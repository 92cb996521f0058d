Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.Diagnostics
Imports RenvaVo.Components.CommonUtils

Namespace CommonUtils

    Public Class Encryption

        Public Shared Function Encrypt(ByVal sInput As String) As String

            ' Process:
            ' 1. Take each letter of the input in turn.
            ' 2. If it's in the printable range (32 to 252), shift it by its position within that range.
            ' 3. Any other letter is passed through unchanged.

            Dim iA As Integer
            Dim iCode As Integer
            Dim sString As String

            sString = ""
            For iA = 1 To Len(sInput)
                iCode = AscW(Mid(sInput, iA, 1))
                If iCode >= 32 AndAlso iCode <= 252 Then
                    iCode = ((iCode - 32 + iA) Mod 221) + 32
                End If
                sString = sString & ChrW(iCode)
            Next

            Return sString

        End Function

        Public Shared Function Decrypt(ByVal sInput As String) As String

            ' Process:
            ' 1. Take each letter of the input in turn.
            ' 2. If it's in the printable range (32 to 252), shift it back by its position within that range.
            ' 3. Any other letter is passed through unchanged.

            Dim iA As Integer
            Dim iCode As Integer
            Dim sString As String

            sString = ""
            For iA = 1 To Len(sInput)
                iCode = AscW(Mid(sInput, iA, 1))
                If iCode >= 32 AndAlso iCode <= 252 Then
                    iCode = ((((iCode - 32 - iA) Mod 221) + 221) Mod 221) + 32
                End If
                sString = sString & ChrW(iCode)
            Next

            Return sString

        End Function

    End Class
End Namespace
