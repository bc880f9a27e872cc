Option Explicit On
Option Strict On
Option Infer On

Namespace CommHigh
''' <summary>
''' Error Exception for some General Communication Errors
''' </summary>
''' <remarks>
''' </remarks>
Public Class exGeneralException
    Inherits System.Exception

    ''' <summary>
    ''' Stores the exception message
    ''' </summary>
    ''' <remarks></remarks>
    Private _exMessage As String
#Region "unused"
    ''' <summary>
    ''' Stores a reference to a nested inner exception, defaults to nothing if not set in constructor
    ''' </summary>
    ''' <remarks></remarks>
    Private _innerException As System.Exception

#End Region

    ''' <summary>
    ''' Stores the requested Class object; defaults to Empty String
    ''' </summary>
    ''' <remarks></remarks>
    Private _strClass As String = String.Empty
    ''' <summary>
    ''' Stores the requested Method object; defaults to Empty String
    ''' </summary>
    ''' <remarks></remarks>
    Private _strMethod As String = String.Empty
    ''' <summary>
    ''' Stores the requested Object object; defaults to Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Private _oObject As String = Nothing
    ''' <summary>
    ''' Stores the requested Communication error; defaults to the enum value 0
    ''' </summary>
    ''' <remarks></remarks>
    Private _enCommunicationError As enCommunicationErrors = CType(0, enCommunicationErrors)

    ''' <summary>
    ''' initialize exception with message
    ''' </summary>
    ''' <param name="strMessage">exception message</param>
    ''' <remarks></remarks>
    Public Sub New(strMessage As String)
        MyBase.New(strMessage)
        ' Class and method stay empty strings and the communication error stays at the enum value
        ' 0.
        Me._exMessage = strMessage
    End Sub
#Region "unused"

    ''' <summary>
    ''' Initialize exception with message and nested inner exception
    ''' </summary>
    ''' <param name="strMessage">exception message</param>
    ''' <param name="exInnerException">nested inner exception</param>
    ''' <remarks></remarks>
    Public Sub New(strMessage As String, ByRef exInnerException As System.Exception)
        MyBase.New(strMessage, exInnerException)
        Me._exMessage = strMessage
        ' The inner exception is passed ByRef but only read, and is kept in this private
        ' field and in the base exception.
        Me._innerException = exInnerException
    End Sub

#End Region

    ''' <summary>
    ''' Initialize exception with message and nested enCommunicationError
    ''' </summary>
    ''' <param name="strMessage">exception message</param>
    ''' <param name="enCommunicationError">communication error</param>
    ''' <remarks></remarks>
    Public Sub New(strMessage As String, ByRef enCommunicationError As enCommunicationErrors)
        MyBase.New(strMessage)
        ' The error code is passed ByRef but only read here, so the caller's variable keeps its
        ' value.
        Me._exMessage = strMessage
        Me._enCommunicationError = enCommunicationError
    End Sub

    ''' <summary>
    ''' Initialize exception with message and Class / Method
    ''' </summary>
    ''' <param name="strMessage">exception message</param>
    ''' <param name="strClass">String Class Defaults to Empty String
    ''' </param>
    ''' <param name="strMethod">String Method Defaults to Empty String</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(strMessage As String, strClass As String, strMethod As String)
        MyBase.New(strMessage)
        Me._exMessage = strMessage
        ' Class and method are only stored; this class offers no getter for them, and
        ' getCommunicationError is its only accessor.
        Me._strClass = strClass
        Me._strMethod = strMethod
    End Sub

    ''' <summary>
    ''' Returns the code given to the constructor, or the enum value 0 when another constructor was
    ''' used.
    ''' </summary>
    Public Function getCommunicationError() As enCommunicationErrors
        Return Me._enCommunicationError
    End Function

End Class
End Namespace
