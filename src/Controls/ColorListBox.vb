' Shows AutoCAD colour entries in an owner-drawn list. Each item is a ColorMember whose Index is
' turned into an AutoCAD index colour and painted as a filled row, with a white border, or a
' thicker blue one when selected. Rows are one and a half font heights tall. When the mouse enters
' the list, the current selection's Index is saved in PreviousColor, and every selection change is
' re-raised as this control's own SelectionChanged event.
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors

Namespace Controls
Public Class ColorListBox

    ''' <summary>
    ''' Holds the Index that was selected when the mouse last entered the list, or -800 if nothing
    ''' was selected then; callers can also overwrite it.
    ''' </summary>
    Private m_nPreviousColor As Int64

    Public Sub New()


        InitializeComponent()

    End Sub

    Public Property PreviousColor() As Int64
        Get
            Return m_nPreviousColor
        End Get
        Set(ByVal Value As Int64)
            m_nPreviousColor = Value
        End Set
    End Property

    Public ReadOnly Property Lines() As ListBox
        Get
            Return lstColor
        End Get
    End Property

    Private Sub Color_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstColor.MouseEnter
        m_nPreviousColor = SelectedColor()
    End Sub


    Public Event SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub Color_SelIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstColor.SelectedIndexChanged
        RaiseEvent SelectionChanged(Me, System.EventArgs.Empty)
    End Sub

    Private Sub Color_ListBoxMeasure(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles lstColor.MeasureItem
        ' Integer division truncates, so a 13-pixel font gives 39 \ 2 = 19 pixels.
        e.ItemHeight = (3 * lstColor.Font.Height) \ 2
    End Sub



    Private Sub Color_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstColor.DrawItem

        ' A negative Index has no item behind it, so nothing is painted.
        If e.Index >= 0 Then

            ' The cast throws if an item added to the list is not a ColorMember.
            Dim entry As New ColorMember(CType(lstColor.Items(e.Index), ColorMember).Text, CType(lstColor.Items(e.Index), ColorMember).Index)

            ' CShort throws OverflowException for an Index outside the Short range.
            Dim cmEntryColour As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByColor, CShort(entry.Index))

            Using brush As New SolidBrush(cmEntryColour.ColorValue)
                e.Graphics.FillRectangle(brush, e.Bounds)
            End Using

            ' A selected row gets the blue border, whatever other state flags (such as Focus) it
            ' has; the others get the white border.
            If (e.State And DrawItemState.Selected) = 0 Then

                e.Graphics.DrawRectangle(Pens.White, e.Bounds)

            Else

                Using pen As New Pen(Brushes.Blue, 2.5)
                    e.Graphics.DrawRectangle(pen, e.Bounds)
                End Using

            End If
        End If


    End Sub

    Private Function SelectedColor() As Int64
        If (lstColor.SelectedIndex > -1) Then
            Return CType(lstColor.Items(lstColor.SelectedIndex), ColorMember).Index
        Else
            ' Returned when no item is selected.
            Return -800
        End If
    End Function

    ''' <summary>
    ''' Any key press moves the selection up one row, so 3 becomes 2, and from row 0 the index
    ''' becomes -1, which clears the selection.
    ''' </summary>
    Private Sub KeyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstColor.KeyPress
        Dim index As Integer
        index = lstColor.SelectedIndex
        If index > -1 Then index -= 1
        lstColor.SelectedIndex = index
    End Sub

End Class

''' <summary>
''' Pairs display text with the colour index that DrawItem paints and SelectedColor returns.
''' </summary>
Public Class ColorMember

    Private m_strText As String
    Private m_nIndex As Int64

    Public Sub New(ByVal sText As String, ByVal nIndex As Int64)

        Text = sText
        Index = nIndex

    End Sub

    Public Property Text() As String
        Get
            Return m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    Public Property Index() As Int64
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Int64)
            m_nIndex = Value
        End Set
    End Property

End Class
End Namespace
