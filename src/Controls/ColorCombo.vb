' Wraps an owner-drawn combo box whose entries are color numbers; it paints each row with a fill
' chosen by the row's position and exposes the selection by item text rather than by position.
' MeasureItem fixes the row height, and DrawItem picks the fill. Position 0, position 8 and the
' last entry get fixed fills, and every other position is mapped through
' RenvaVo.Colors.AcadColorFromIndex. SelectedIndex reads and writes item text, so callers pass and
' receive color numbers, not list positions.
Imports RenvaVo
Imports RenvaVo.Components.Controls
Imports RenvaVo.Common
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices


Namespace Controls
Public Class ColorCombo

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Event SelectionChanged(ByVal nIndex As Long, ByVal nWeight As Long)
    Private _previousColor As Long
    Public Property PreviousColor() As Long
        Get
            Return _previousColor
        End Get
        Set(ByVal Value As Long)
            _previousColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives callers the inner combo box itself, for example to fill its Items. DrawItem colors
    ''' rows by position, so items added here should follow that order.
    ''' </summary>
    Public ReadOnly Property Lines() As ComboBox
        Get
            Return Me.cboColor
        End Get
    End Property

    Private Sub cboColor_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles cboColor.MeasureItem
        ' Every row is 22 pixels tall; WinForms raises MeasureItem only when the draw mode allows
        ' variable item heights.
        e.ItemHeight = 22
    End Sub

    Private Sub cboColor_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboColor.DrawItem
        Dim bc As Color


        ' Index is -1 when there is no item to draw, such as an empty edit area, so nothing is
        ' painted then.
        If e.Index >= 0 Then

            e.DrawBackground()

            ' The branches are tested in order, so with exactly nine entries, position 8 gets the
            ' dark gray fill rather than the light gray last-entry fill.
            If e.Index = 0 Then
                bc = Color.Black
                Using myBrush As New SolidBrush(bc), sf As New StringFormat()
                    e.Graphics.FillRectangle(myBrush, e.Bounds)

                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = StringAlignment.Near

                    e.Graphics.DrawString(Me.cboColor.Items(e.Index).ToString, e.Font, Brushes.White, e.Bounds, sf)
                End Using


            ElseIf e.Index = 8 Then
                bc = Color.DarkGray
                Using myBrush As New SolidBrush(bc), sf As New StringFormat()
                    e.Graphics.FillRectangle(myBrush, e.Bounds)

                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = StringAlignment.Near

                    e.Graphics.DrawString(Me.cboColor.Items(e.Index).ToString, e.Font, Brushes.White, e.Bounds, sf)
                End Using

            ElseIf e.Index = Me.cboColor.Items.Count - 1 Then
                bc = Color.LightGray
                Using myBrush As New SolidBrush(bc), sf As New StringFormat()
                    e.Graphics.FillRectangle(myBrush, e.Bounds)

                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = StringAlignment.Near

                    e.Graphics.DrawString(Me.cboColor.Items(e.Index).ToString, e.Font, Brushes.Black, e.Bounds, sf)
                End Using
            Else

                ' Other rows use their position, not their text, as the color index. For example,
                ' row 3 is filled with AcadColorFromIndex(3), snapped to the nearest color the
                ' graphics surface can show.
                bc = e.Graphics.GetNearestColor(RenvaVo.Colors.AcadColorFromIndex(e.Index))
                Using myBrush As New SolidBrush(bc), sf As New StringFormat()
                    e.Graphics.FillRectangle(myBrush, e.Bounds)

                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = StringAlignment.Near

                    e.Graphics.DrawString(Me.cboColor.Items(e.Index).ToString, e.Font, Brushes.Black, e.Bounds, sf)
                End Using

            End If


        End If

    End Sub


    Public Property SelectedIndex() As Integer
        Get
            ' Returns the selected item's text as a number; with no selection CInt of Nothing
            ' gives 0, and non-numeric text makes CInt throw.
            Return CInt(Me.cboColor.SelectedItem)
        End Get

        Set(ByVal Value As Integer)
            ' Looks the number up by exact item text, so setting 12 selects the row reading "12",
            ' and a number with no matching row selects position 7 instead.
            If (Me.cboColor.FindStringExact(CStr(Value)) <> -1) Then
                Me.cboColor.SelectedIndex = Me.cboColor.FindStringExact(CStr(Value))

            Else
                Me.cboColor.SelectedIndex = 7

            End If
        End Set

    End Property

End Class
End Namespace
