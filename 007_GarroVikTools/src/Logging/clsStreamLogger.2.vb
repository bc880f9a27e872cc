' Writes each entry as one line of its ToString text to a TextWriter supplied by the caller, which
' this logger then owns: Dispose flushes and closes it.
Namespace Logging
''' <summary>
''' Logger which logs to a TextWriter.
''' </summary>
''' <remarks></remarks>
Public Class clsStreamLogger
    Inherits clsAbstractLogger

    Private oWriter As System.IO.TextWriter

    Public Sub New(ByVal writer As System.IO.TextWriter)
        MyBase.New()

        Me.oWriter = writer
    End Sub

    Public Sub New(ByVal writer As System.IO.TextWriter, ByVal loglevel As enLogType)
        Me.New(writer)

        Me.LoggingLevel = loglevel
    End Sub

    Public Sub New(ByVal writer As System.IO.TextWriter, ByVal loglevel As enLogType, ByVal bStrict As Boolean)
        Me.New(writer, loglevel)
        Me.StrictLevel = bStrict
    End Sub

    Public Property Writer() As System.IO.TextWriter
        Get
            Return Me.oWriter
        End Get
        Set(ByVal value As System.IO.TextWriter)
            Me.oWriter = value
        End Set
    End Property

    ''' <summary>
    ''' This only flushes. doLog has already written the lines but does not flush, so output may
    ''' stay buffered until this call or Dispose.
    ''' </summary>
    Public Sub writeLog()
        Me.oWriter.Flush()
    End Sub

    Protected Overrides Sub doLog(Of T As ILog)(ByVal log As T)
        Me.oWriter.WriteLine(log.ToString())
    End Sub


    ''' <summary>
    ''' Returns an empty list, as we do not have direct access to the logs.
    ''' </summary>
    Public Overrides Function getLogs() As List(Of clsGeneralLog)
        Return New List(Of clsGeneralLog)
    End Function

    ''' <summary>
    ''' A second call does nothing because the field is cleared, but a doLog after Dispose fails on
    ''' the missing writer.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Me.oWriter IsNot Nothing Then
            Me.oWriter.Flush()
            Me.oWriter.Close()
            Me.oWriter = Nothing
        End If
    End Sub
End Class
End Namespace
