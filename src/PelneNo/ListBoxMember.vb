Option Explicit On

Namespace PelneNo
    ''' <summary>
    ''' Holds a list item for a ListBox or Combobox.
    ''' The Class holds a DisplayValue and an ItemData
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ListBoxMember
        ''' <summary>
        ''' There is no ToString override, so a ListBox or ComboBox shows the type name unless
        ''' DisplayMember is set to "DisplayValue"; ValueMember can be set to "ItemData".
        ''' </summary>
        Private lsItemText As String
        Private lnItemData As Long
        Private lsExtra As String

        ''' <summary>
        ''' Leaves ExtraInfo as Nothing; use the three-argument form when an extra string is needed.
        ''' </summary>
        Public Sub New(ByVal sDisplayValue As String, ByVal nItemData As Long)
            'set the display text for the listbox
            lsItemText = sDisplayValue
            'set the data assoicated with this listbox item
            lnItemData = nItemData
        End Sub

        Public Sub New(ByVal sDisplayValue As String, ByVal nItemData As Long, ByVal sExtra As String)
            'set the display text for the listbox
            lsItemText = sDisplayValue
            'set the data assoicated with this listbox item
            lnItemData = nItemData
            'set the extra field
            lsExtra = sExtra
        End Sub

        Public Property DisplayValue() As String
            Get
                DisplayValue = lsItemText
            End Get
            Set(ByVal Value As String)
                lsItemText = Value
            End Set
        End Property

        ''' <summary>
        ''' Long is 64-bit, so any Int64 key fits without truncation.
        ''' </summary>
        Public Property ItemData() As Long
            Get
                ItemData = lnItemData
            End Get
            Set(ByVal Value As Long)
                lnItemData = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing until set by the three-argument constructor or by this setter.
        ''' </summary>
        Public Property ExtraInfo() As String
            Get
                ExtraInfo = lsExtra
            End Get
            Set(ByVal Value As String)
                lsExtra = Value
            End Set
        End Property
    End Class
End Namespace
