' Declares three exception classes with the same layout. Each keeps a message, an optional inner
' exception and optional class and method names in private fields, set by one of three
' constructors. The base Exception is constructed without arguments, so these values sit only in
' the fields and are not passed to the base class.
Option Explicit On
Option Infer Off
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports GarroVik.EpromImage
Imports GarroVik.ObjectDataDictionaries
Imports GarroVik.ObjectDataParameters
Imports GarroVik.Communication.DriveCommunication.DriveParameters
Imports GarroVik.Communication.DriveCommunication.DriveNodeDatas
Imports GarroVik.Communication.DriveCommunication.DriveRunningParams
Imports GarroVik.Communication.DriveCommunication.DSPs

Namespace EpromImage

    ''' <summary>
    ''' The overload chosen decides which fields are filled; the rest stay Nothing or String.Empty.
    ''' </summary>
    Public Class exEpromSizeException
        Inherits Exception

        Dim _exMessage As String
        Dim _innerException As Exception
        ''' <summary>
        ''' Stays String.Empty unless the three-string constructor is used.
        ''' </summary>
        Dim _strClass As String = String.Empty
        Dim _strMethod As String = String.Empty

        Public Sub New(strMessage As String)
            Me._exMessage = strMessage
        End Sub

        ''' <summary>
        ''' ByRef is not needed here; the parameter is only read and stored.
        ''' </summary>
        Public Sub New(strMessage As String, ByRef exInnerException As Exception)
            Me._exMessage = strMessage
            Me._innerException = exInnerException
        End Sub

        ''' <summary>
        ''' This overload leaves the inner exception as Nothing.
        ''' </summary>
        Public Sub New(strMessage As String, strClass As String, strMethod As String)
            Me._exMessage = strMessage
            Me._strClass = strClass
            Me._strMethod = strMethod
        End Sub

    End Class
    ''' <summary>
    ''' Same fields and constructors as exEpromSizeException; only the type differs, so a catch
    ''' block can tell the cases apart.
    ''' </summary>
    Public Class exParameterdetailNotFoundException
        Inherits Exception

        Dim _exMessage As String
        Dim _innerException As Exception
        Dim _strClass As String = String.Empty
        Dim _strMethod As String = String.Empty

        Public Sub New(strMessage As String)
            Me._exMessage = strMessage
        End Sub

        Public Sub New(strMessage As String, ByRef exInnerException As Exception)
            Me._exMessage = strMessage
            Me._innerException = exInnerException
        End Sub

        Public Sub New(strMessage As String, strClass As String, strMethod As String)
            Me._exMessage = strMessage
            Me._strClass = strClass
            Me._strMethod = strMethod
        End Sub

    End Class
    ''' <summary>
    ''' Same layout again; the value and the bit count are not stored, only the text passed in.
    ''' </summary>
    Public Class exValueIsNotFittingBitcountException
        Inherits Exception

        Dim _exMessage As String
        Dim _innerException As Exception
        Dim _strClass As String = String.Empty
        Dim _strMethod As String = String.Empty

        Public Sub New(strMessage As String)
            Me._exMessage = strMessage
        End Sub

        Public Sub New(strMessage As String, ByRef exInnerException As Exception)
            Me._exMessage = strMessage
            Me._innerException = exInnerException
        End Sub

        Public Sub New(strMessage As String, strClass As String, strMethod As String)
            Me._exMessage = strMessage
            Me._strClass = strClass
            Me._strMethod = strMethod
        End Sub

    End Class


End Namespace
