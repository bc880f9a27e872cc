' Keeps all entries in one XML file, loading and rewriting the whole file through
' clsXmlLogFileSerializer for each entry.
Namespace Logging
''' <summary>
''' Logger which stores its logs within an xml file.
''' </summary>
''' <remarks></remarks>
Public Class clsXMLLogger
    Inherits clsAbstractLogger

    Private strFilename As String

    Public Sub New(ByVal strFilename As String)
        MyBase.New()

        Me.strFilename = strFilename

    End Sub

    Public Sub New(ByVal strFilename As String, ByVal loglevel As enLogType)
        Me.New(strFilename)
        Me.LoggingLevel = loglevel

    End Sub


    Public Sub New(ByVal strFilename As String, ByVal loglevel As enLogType, ByVal bStrict As Boolean)
        Me.New(strFilename, loglevel)
        Me.StrictLevel = bStrict
    End Sub

    Public Property FileName() As String
        Get
            Return Me.strFilename
        End Get
        Set(ByVal value As String)
            Me.strFilename = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is a read, an append and a full write, so the cost grows with file size. If the
    ''' file exists but cannot be read, readFile returns an empty log file object, and the rewrite
    ''' then keeps only this entry. writeFile reports failure only through its Boolean, which is not
    ''' used here.
    ''' </summary>
    Protected Overrides Sub doLog(Of T As clsGeneralLog)(ByVal log As T)

        Dim oLogs As clsXMLLogfile = Nothing

        If System.IO.File.Exists(strFilename) Then
            oLogs = clsXmlLogFileSerializer.readFile(Me.FileName)
        End If

        If oLogs Is Nothing Then
            oLogs = New clsXMLLogfile
        End If

        If oLogs.Logs Is Nothing Then
            oLogs.Logs = New List(Of clsGeneralLog)
        End If

        oLogs.Logs.Add(log.GetXMLLogObject())
        clsXmlLogFileSerializer.writeFile(Me.FileName, oLogs)

    End Sub

    ''' <summary>
    ''' Deletes the file so the next doLog starts a new one; errors are ignored.
    ''' </summary>
    Public Sub resetFile()
        Try
            If System.IO.File.Exists(strFilename) Then
                System.IO.File.Delete(strFilename)
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' An empty list comes only from a missing file. An unreadable file makes readFile return an
    ''' object whose Logs is Nothing, and that Nothing is returned.
    ''' </summary>
    Public Overrides Function getLogs() As List(Of clsGeneralLog)
        Try
            If System.IO.File.Exists(strFilename) Then
                Return clsXmlLogFileSerializer.readFile(Me.FileName).Logs
            End If
        Catch

        End Try

        Return New List(Of clsGeneralLog)
    End Function


    Public Overrides Sub Dispose()

    End Sub
End Class
End Namespace
