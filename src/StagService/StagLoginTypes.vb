Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace StagService
''' <summary>
''' The licence service's answer to Login, sent as LoginStruct.eResult. The member names are the
''' values on the wire.
''' </summary>
<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Enum eLoginResult
    ''' <summary>
    ''' Refused is the first member and has the value 0, so an eLoginResult field that is never
    ''' assigned reads as refused.
    ''' </summary>
    LoginResult_Refused
    LoginResult_Valid
    LoginResult_DemoMode
End Enum

'''<remarks/>
Public Delegate Sub VersionCompletedEventHandler(ByVal sender As Object, ByVal e As VersionCompletedEventArgs)

'''<remarks/>
Public Class VersionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    ''' <summary>
    ''' Being Friend, these arguments are built only within this assembly, from the call's return
    ''' values, its error and whether it was cancelled.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws if the call failed or was cancelled (a TargetInvocationException wrapping
            ' Error, or an InvalidOperationException), so callers check Error and Cancelled before
            ' reading Result.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
Public Delegate Sub LoginCompletedEventHandler(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)

'''<remarks/>
Public Class LoginCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As LoginStruct
        Get
            Me.RaiseExceptionIfNecessary
            ' As in VersionCompletedEventArgs, element 0 of results is the single return value;
            ' here it is the LoginStruct the service sent.
            Return CType(Me.results(0),LoginStruct)
        End Get
    End Property
End Class

End Namespace
