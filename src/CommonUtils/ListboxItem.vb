Option Strict On
Option Explicit On

Namespace CommonUtils

    ''' <summary>
    ''' Holds one ComboBox entry, pairing a display string with a Long item data and a second text
    ''' value. The class has no ToString override, so a ComboBox shows its type name unless
    ''' DisplayMember is set to "DisplayValue".
    ''' </summary>
    Public Class ListboxItem
        Private mlItemData As Long
        Private msDisplayValue As String
        Private msTextData As String

        Property DisplayValue() As String
            Get
                Return msDisplayValue
            End Get
            Set(ByVal value As String)
                msDisplayValue = value
            End Set
        End Property
        Property ItemData() As Long
            Get
                Return mlItemData
            End Get
            Set(ByVal value As Long)
                mlItemData = value
            End Set
        End Property
        Property TextData() As String
            Get
                Return msTextData
            End Get
            Set(ByVal value As String)
                msTextData = value
            End Set
        End Property


        ''' <summary>
        ''' GetSQLTabelToListbox passes the same column value as both sDisplayValue and sData.
        ''' </summary>
        Public Sub New(ByVal sDisplayValue As String, ByVal lItemData As Long, ByVal sData As String)
            msDisplayValue = sDisplayValue
            mlItemData = lItemData
            msTextData = sData
        End Sub

    End Class

End Namespace
