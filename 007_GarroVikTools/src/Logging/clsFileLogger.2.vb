' Appends each log as one formatted line to the text file named by FileName. The file is opened
' and closed for every entry, so nothing holds it between writes. resetFile empties the file.
' getLogs does not read the file and returns a new empty list.
Namespace Logging

Public Class clsFileLogger
    Inherits clsAbstractLogger

    Private _strFilename As String

    Public Sub New(strFilename As String)
        Me._strFilename = strFilename
    End Sub

    Public Sub New(strFilename As String, oLoglevel As enLogType)
        Me.New(strFilename)
        Me.LoggingLevel = oLoglevel
    End Sub

    Public Sub New(strFilename As String, oLoglevel As enLogType, bStrict As Boolean)
        Me.New(strFilename, oLoglevel)
        Me.StrictLevel = bStrict
    End Sub


    Public Property FileName As String
        Get
            Return _strFilename
        End Get
        Set(value As String)
            _strFilename = value
        End Set
    End Property

    Protected Overrides Sub doLog(Of T As ILog)(log As T)
        ' Append mode creates the file if it is absent and writes at its end; FileShare.Write lets
        ' other writers open the file at the same time.
        Using oStream As New System.IO.FileStream(FileName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.Write)
            Using oWriter As New System.IO.StreamWriter(oStream)
                ' The cast requires log to be a clsGeneralLog; any other ILog implementation
                ' raises InvalidCastException.
                oWriter.WriteLine(CType(CObj(log), clsGeneralLog).ToString)
                oWriter.Flush()
                oWriter.Close()
            End Using
        End Using

    End Sub

    Public Sub resetFile()
        ' Create mode truncates an existing file to zero length, so writing an empty string leaves
        ' the file empty.
        Using oStream As New System.IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Using oWriter As New System.IO.StreamWriter(oStream)
                oWriter.Write(String.Empty)
                oWriter.Flush()
                oWriter.Close()
            End Using
        End Using
    End Sub

    Public Overrides Function getLogs() As System.Collections.Generic.List(Of clsGeneralLog)
        Return New List(Of clsGeneralLog)
    End Function

    Public Overrides Sub Dispose()

    End Sub

End Class
End Namespace
