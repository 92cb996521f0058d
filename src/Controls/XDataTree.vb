' A user control holding one sorted list, created with it; callers may change entries but cannot
' replace it.
Namespace Controls
    Partial Public Class XDataTree
        Inherits System.Windows.Forms.UserControl

        Public ReadOnly Property XData() As System.Collections.SortedList
            Get
                Return m_XData
            End Get
        End Property

        Private m_XData As New System.Collections.SortedList
    End Class
End Namespace
