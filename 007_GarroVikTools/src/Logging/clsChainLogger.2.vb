Option Explicit On
Option Strict On

Imports System
Imports GarroVik.Tools.Utilities

Namespace Logging

    ''' <summary>
    ''' Chains a list of Loggers to executes log-logic one-by-one.
    ''' 
    ''' When ignoring logger-loglelvels (bStrict == false) , then logs will be 
    ''' processed by the underlying loggers despite.
    ''' When using the strict mode (bStrict == true), the logging level of 
    ''' the underlying loggers will be considered.
    ''' </summary>

    Public Class clsChainLogger
        Inherits clsAbstractLogger

#Region "Declarations"

        Private oLoggerList As New List(Of clsAbstractLogger)

#End Region

#Region "Constructors"

        Public Sub New(ByVal loglevel As enLogType, ByVal bStrict As Boolean)
            Me.LoggingLevel = loglevel
            Me.StrictLevel = bStrict
        End Sub

        ''' <summary>
        ''' Without level and strict arguments, LoggingLevel and StrictLevel keep the base class
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal ParamArray oLoggerList As clsAbstractLogger())
            Me.oLoggerList.AddRange(oLoggerList)
        End Sub

        Public Sub New(ByVal loglevel As enLogType, ByVal bStrict As Boolean, ByVal ParamArray oLoggers As clsAbstractLogger())
            Me.New(oLoggers)
            Me.LoggingLevel = loglevel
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

        ''' <summary>
        ''' cycles through every logger in the logger list to progress with the log logic
        ''' </summary>
        Protected Overrides Sub doLog(Of T As ILog)(log As T)
            ' Every logger runs even after one fails, and any failure makes the call throw once
            ' all have run. Loggers skipped by IsLoggable don't count as failures. An empty list
            ' logs nothing and never throws.
            Dim bHandled As Boolean = True
            For Each Logger As ILogger In oLoggerList
                ' Each child filters by its own level, not by this chain's.
                If TypeOf Logger Is clsAbstractLogger AndAlso Not CType(Logger, clsAbstractLogger).IsLoggable(log.LogType) Then
                    Continue For
                End If
                Try
                    Logger.doLog(log)
                Catch
                    bHandled = False
                End Try
            Next

            If Not bHandled Then
                Throw New clsGeneralLogException("Log not handled.", log)
            End If
        End Sub

        ''' <summary>
        ''' Retrieves a list of logs matching the logger's filter conditions.
        ''' Therefore  it returns every log stored by the ChainLogger.  
        ''' </summary>
        Public Overrides Function getLogs() As List(Of clsGeneralLog)
            ' Results are joined in list order. Children returning Nothing are skipped, and
            ' duplicates are kept.
            Dim oRet As New List(Of clsGeneralLog)
            For Each Logger As ILogger In oLoggerList
                Dim oList As List(Of clsGeneralLog) = Logger.getLogs
                If oList IsNot Nothing Then
                    oRet.AddRange(oList)
                End If
            Next
            Return oRet
        End Function

        ''' <summary>
        ''' Disposes only the children. A logger held by two chains gets disposed twice.
        ''' </summary>
        Public Overrides Sub Dispose()
            For Each logger As clsAbstractLogger In oLoggerList
                CType(logger, IDisposable).Dispose()
            Next
        End Sub
#End Region

    End Class

End Namespace
