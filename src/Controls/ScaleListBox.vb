' Wraps one list box, relaying its selection changes upward as a parameterless event and exposing
' the box's displayed text as UnitScale.
Imports System.ComponentModel

Namespace Controls
Public Class ScaleListBox
    'Regions: All my stuff
#Region "Local variables, Constants and Readonly Variables"

#End Region
#Region "Enumerations, Shared and Static variables"
    Public Enum ControlIds
        lstScaleID
    End Enum
    Public Event SelectedIndexChanged()
#End Region

    'Regions: My code
#Region "Properties"

#End Region
#Region "Methods"

    ''' <summary>
    ''' Listeners receive no value and must read UnitScale for the new choice.
    ''' </summary>
    Private Sub Selected(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstScale.SelectedIndexChanged
        'Pass it up
        RaiseEvent SelectedIndexChanged()
    End Sub

#End Region
    Public Property UnitScale() As String
        Get
            Return lstScale.Text
        End Get
        Set(ByVal Value As String)
            lstScale.Text = Value
        End Set
    End Property
End Class
End Namespace
