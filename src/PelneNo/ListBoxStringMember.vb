Option Explicit On

Namespace PelneNo
    'Same as ListBoxMember but with a String as ItemData
    Public Class ListBoxStringMember
        ''' <summary>
        ''' There is no ToString override, so bind with DisplayMember "DisplayValue" and ValueMember
        ''' "ItemData".
        ''' </summary>
        Private lsItemText As String
        Private lsItemData As String

        ''' <summary>
        ''' Both values are stored as passed, so either may be Nothing.
        ''' </summary>
        Public Sub New(ByVal sDisplayValue As String, ByVal sItemData As String)
            'set the display text for the listbox
            lsItemText = sDisplayValue
            'set the data assoicated with this listbox item
            lsItemData = sItemData
        End Sub


        Public Property DisplayValue() As String
            Get
                DisplayValue = lsItemText
            End Get
            Set(ByVal Value As String)
                lsItemText = Value
            End Set
        End Property

        Public Property ItemData() As String
            Get
                ItemData = lsItemData
            End Get
            Set(ByVal Value As String)
                lsItemData = Value
            End Set
        End Property

    End Class
End Namespace
