' Recolors a Windows Forms control and its whole child tree for a dark (theme 1) or light (theme
' 0) scheme. Buttons get their own colors and their children are not visited, while any other
' theme value changes nothing.
Namespace PelneNo
Public Class Display

    Public Shared Sub SetColorThemeColors(ByRef oControl As Control, shTheme As Short)
        ' Created only so that its runtime type can be compared with oControl's type.
        Dim oButton As New System.Windows.Forms.Button
        Dim oText As New System.Windows.Forms.TextBox

        Dim i As Integer

        If shTheme = 1 Then ' Dark
            Dim ColorBg As Color = Color.FromArgb(55, 55, 55)
            Dim ColorBf As Color = Color.FromArgb(55, 55, 55)
            Dim ColorTx As Color = Color.FromArgb(220, 220, 220)

            ' The exact type comparison means a class derived from Button does not match here, so
            ' it takes the background branch and its children are recursed.
            If Not oControl.GetType Is oButton.GetType Then
                oControl.BackColor = ColorBg
                oControl.ForeColor = ColorTx

                For i = 0 To oControl.Controls.Count - 1
                    SetColorThemeColors(oControl.Controls(i), shTheme)
                Next i
            Else
                ' oButton ist ein Button
                oControl.BackColor = ColorBf
                oControl.ForeColor = ColorTx
            End If

        ElseIf shTheme = 0 Then ' Light
            ' Light mode restores the framework's default colors rather than fixed values.
            Dim ColorBg As Color = Control.DefaultBackColor
            Dim ColorBf As Color = Control.DefaultBackColor
            Dim ColorTx As Color = Control.DefaultForeColor

            If Not oControl.GetType Is oButton.GetType Then
                oControl.BackColor = ColorBg
                oControl.ForeColor = ColorTx

                For i = 0 To oControl.Controls.Count - 1
                    SetColorThemeColors(oControl.Controls(i), shTheme)
                Next i
            Else
                ' oButton ist ein Button
                oControl.BackColor = ColorBf
                oControl.ForeColor = ColorTx

            End If
        End If

    End Sub

    Public Shared Sub ChangeToDark(cControl As Control)

    End Sub

    Public Shared Sub ChangeToLight(cControl As Control)

    End Sub

End Class
End Namespace
