' Sends each log entry to every logger in its list and merges the logs they store, so a group of
' loggers can be used as one clsAbstractLogger. Each constructor calls the next simpler one: the
' list is set first, then the level, then strictness.
Option Explicit On
Option Strict On

Imports System
Imports GarroVik.Tools.Utilities

Namespace Logging

    ''' <summary> Represents a composite of many different Loggers.
    ''' </summary>
    Public Class clsCompositeLogger
        Inherits clsAbstractLogger

#Region "Declarations"

        Private oLoggerList As New List(Of clsAbstractLogger)

#End Region

#Region "Constructors"

        Public Sub New(ByVal oLoggerList As List(Of clsAbstractLogger))
            ' The caller's list object is stored as it is, not copied, so later changes the caller
            ' makes to that list also apply here. Passing Nothing replaces the default empty list.
            Me.LoggerList = oLoggerList
        End Sub

        Public Sub New(ByVal oLoggerList As List(Of clsAbstractLogger), ByVal loglevel As enLogType)
            Me.New(oLoggerList)
            Me.LoggingLevel = loglevel
        End Sub

        Public Sub New(ByVal oLoggerList As List(Of clsAbstractLogger), ByVal loglevel As enLogType, ByVal bStrict As Boolean)
            Me.New(oLoggerList, loglevel)
            Me.StrictLevel = bStrict
        End Sub
#End Region

#Region "Properties"

        Public Property LoggerList() As List(Of clsAbstractLogger)
            Set(value As List(Of clsAbstractLogger))
                oLoggerList = value
            End Set
            Get
                Return oLoggerList
            End Get
        End Property

#End Region

#Region "Logic"

        Protected Overrides Sub doLog(Of T As ILog)(log As T)
            ' Every child receives the entry, whatever its own logging level. An exception from
            ' one child is caught and discarded, so the remaining children still run and the
            ' caller sees no failure. The loop reads the property, so it uses any list assigned
            ' later through LoggerList.
            For Each logger As ILogger In LoggerList
                Try
                    logger.doLog(log)
                Catch ex As Exception
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Joins each child's logs in list order. A child that returns Nothing adds nothing, so the
        ''' result is an empty list, never Nothing, when no child has logs.
        ''' </summary>
        Public Overrides Function getLogs() As List(Of clsGeneralLog)
            Dim oRet As New List(Of clsGeneralLog)
            For Each Logger As ILogger In LoggerList
                Dim oList As List(Of clsGeneralLog) = Logger.getLogs
                If oList IsNot Nothing Then
                    oRet.AddRange(oList)
                End If
            Next
            Return oRet
        End Function

        Public Overrides Sub Dispose()
            ' Disposes each child in list order. If one child's Dispose throws, the children after
            ' it are not reached.
            For Each logger As clsAbstractLogger In LoggerList
                CType(logger, IDisposable).Dispose()
            Next
        End Sub
#End Region

    End Class 'clsCompositeLogger

End Namespace
