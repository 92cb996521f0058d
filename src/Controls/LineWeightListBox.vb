' Shows AutoCAD lineweights as an owner-drawn list where each LineWeightMember's Index picks a
' weight from the shared LineWeightValues table, and the measure and draw handlers size and paint
' a sample line that grows with that weight. Choosing an item, or the list losing focus while the
' control is visible, raises SelectionChanged with the selected value and the weight in hundredths
' of a millimetre.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Controls

Public Class LineWeightListBox

    Public Event SelectionChanged(nIndex As Long, nWeight As Long)

    Public ReadOnly Property Lines() As ListBox
        Get
            Return Me.lstWeight
        End Get
    End Property

    ''' <summary>
    ''' Detaches the measure and draw handlers before disposing the inner list, and is skipped when
    ''' the list was never created.
    ''' </summary>
    Private Sub LineWeightListBox_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If (Not (Me.lstWeight Is Nothing)) Then
            RemoveHandler Me.lstWeight.MeasureItem, AddressOf Me.lstWeight_MeasureItem
            RemoveHandler Me.lstWeight.DrawItem, AddressOf Me.lstWeight_DrawItem
            Me.lstWeight.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Change On Selections
    ''' </summary>
    Private Sub lstWeight_Index_Changed(ByVal sender As Object, e As EventArgs) _
        Handles lstWeight.SelectedIndexChanged
        ' SelectedValue is used as the table index, so a value of 7 gives LineWeightValues(7) = 25
        ' and the event carries (7, 25).
        Dim nIndex As Long = CLng(Me.lstWeight.SelectedValue)
        Dim nWeight As LineWeight = LWIndexToWeight(CInt(nIndex))
        RaiseEvent SelectionChanged(CLng(Me.lstWeight.SelectedValue), LWWeightToValue(nWeight))
    End Sub

    ''' <summary>
    ''' EndEdit On LostFocus
    ''' </summary>
    Private Sub lstWeight_LostFocus(ByVal sender As Object, e As EventArgs) Handles lstWeight.LostFocus
        ' Runs only while visible, so a hidden control losing focus raises nothing; otherwise this
        ' repeats the index-changed handler.
        If (Me.Visible) Then
            'Same As OnSelectionChanged
            Dim nIndex As Long = CType(Me.lstWeight.SelectedValue, Long)
            Dim nWeight As LineWeight = LWIndexToWeight(CInt(nIndex))
            RaiseEvent SelectionChanged(CLng(Me.lstWeight.SelectedValue), LWWeightToValue(nWeight))
        End If
    End Sub

    Private Sub lstWeight_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles lstWeight.MeasureItem
        Dim nIndex As Long = CType(Me.lstWeight.Items(e.Index), LineWeightMember).Index

        Dim nWeight As LineWeight = LWIndexToWeight(CInt(nIndex))
        ' Weight 0 gives nBigHeight 1 and a height of CInt(59.1 + 54.9 / 0.889) = 121, while
        ' weight 25 gives nBigHeight about 16.79 and a height of about 1096.
        Dim nBigHeight As Double = (114 + (72 * nWeight)) / 114

        Dim nHeight As Integer = CInt(59.1 + ((114 - 59.1) * (nBigHeight / 0.88899999999999)))
        e.ItemHeight = nHeight
    End Sub

    Private Sub lstWeight_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstWeight.DrawItem
        If e.Index < 0 Then Return
        Dim nIndex As Long = CType(Me.lstWeight.Items(e.Index), LineWeightMember).Index
        Dim nWeight As LineWeight = LWIndexToWeight(CInt(nIndex))

        e.DrawBackground()
        Dim nSelected As Boolean = ((e.State And DrawItemState.Selected) = DrawItemState.Selected)

        ' Pen width grows with the square root of the weight, so weight 25 draws a 6-pixel line
        ' and weight 0 a 1-pixel line.
        Using p = New Pen(e.ForeColor, 1 + Math.Sqrt(LWWeightToValue(nWeight)))

            If (nSelected) Then
                ' Setting the brush makes the sample line use the highlight text colour on a
                ' selected row.
                p.Brush = SystemBrushes.HighlightText
                e.Graphics.DrawLine(p, e.Bounds.X + 5, e.Bounds.Y + 3, e.Bounds.Width - 10, e.Bounds.Y + 3)
                e.Graphics.DrawString(CType(Me.lstWeight.Items(e.Index), LineWeightMember).Text, e.Font,
                                      SystemBrushes.HighlightText, e.Bounds.X + 5, e.Bounds.Y + 6)
            Else
                e.Graphics.DrawLine(p, e.Bounds.X + 5, e.Bounds.Y + 3, e.Bounds.Width - 10, e.Bounds.Y + 3)
                e.Graphics.DrawString(CType(Me.lstWeight.Items(e.Index), LineWeightMember).Text, e.Font,
                                      SystemBrushes.ControlText, e.Bounds.X + 5,
                                      e.Bounds.Y + 6)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The lineweights in hundredths of a millimetre, in the order of the members' indexes.
    ''' </summary>
    Private Shared ReadOnly LineWeightValues() As Integer = {0, 5, 9, 13, 15, 18, 20, 25, 30, 35, 40, 50, 53, 60, 70, 80, 90, 100, 106, 120, 140, 158, 200, 211}

    ''' <summary>
    ''' The index must lie from 0 to 23, and the table entry is cast directly to the LineWeight
    ''' enumeration.
    ''' </summary>
    Friend Shared Function LWIndexToWeight(ByVal index As Integer) As LineWeight
        Return CType(LineWeightValues(index), LineWeight)
    End Function

    ''' <summary>
    ''' The weight in hundredths of a millimetre.
    ''' </summary>
    Friend Shared Function LWWeightToValue(ByVal weight As LineWeight) As Long
        Return CLng(weight)
    End Function

End Class

''' <summary>
''' Pairs display text with a position in LineWeightValues, and the measure and draw handlers read
''' both.
''' </summary>
Public Class LineWeightMember

    Public Property Text As String
    Public Property Index As Long

    Public Sub New(sText As String, nIndex As Long)
        Text = sText
        Index = nIndex
    End Sub
End Class

End Namespace
