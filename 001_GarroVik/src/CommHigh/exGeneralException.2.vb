' Exception that carries a message plus, depending on the constructor, an inner exception, a
' communication error code, or class and method names. Only the error code has a public getter;
' the rest is kept in private fields beside the base Exception values.
Imports Garrovik.Communication.Communication

Namespace CommHigh
''' <summary>
''' General Exception class
''' </summary>
''' <remarks></remarks>
Public Class exGeneralException
    Inherits Exception

    Dim _exMessage As String
    Dim _innerException As Exception

    Dim _strClass As String = String.Empty
    Dim _strMethod As String = String.Empty
    Dim _oObject As String = Nothing

    ''' <summary>
    ''' Stays 0 unless the constructor that takes an error code is used.
    ''' </summary>
    Dim _enCommunicationError As enCommunicationErrors = 0

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
        _exMessage = strMessage
    End Sub

    Public Sub New(ByVal strMessage As String, _
                  ByRef exInnerException As Exception)
        MyBase.New(strMessage, exInnerException)
        _exMessage = strMessage
        _innerException = exInnerException
    End Sub

    Public Sub New(ByVal strMessage As String, ByRef enCommunicationError As enCommunicationErrors)
        MyBase.New(strMessage)
        _exMessage = strMessage
        _enCommunicationError = enCommunicationError
    End Sub

    Public Sub New(ByVal strMessage As String, _
                   ByVal strClass As String, ByVal strMethod As String)
        MyBase.New(strMessage)
        'class
        'Method
        _exMessage = strMessage
        _strClass = strClass
        _strMethod = strMethod

    End Sub

    ''' <summary>
    ''' Returns the stored code, or 0 for exceptions built without one.
    ''' </summary>
    Public Function getCommunicationError() As enCommunicationErrors
        Return _enCommunicationError
    End Function

End Class
End Namespace
