Imports System.IO
Imports System.Text

Namespace Utilities
    Public Class clsCSVReaderWriter
        Private strFile As String = ""
        Private bAppend As Boolean = False
        Private Const C_DEFAULT_DELIMITER As String = ","
        Private strDelimiter As String
        Private lstCache As List(Of String)
        Private intLineCounter As Integer = 0
        Private bWritten As Boolean = False

#Region " Constructor "
        Public Sub New(ByVal strFilePath As String)
            MyClass.FilePath = strFilePath
            MyClass.Delimiter = C_DEFAULT_DELIMITER
            MyClass.Cache = New List(Of String)
        End Sub

        Public Sub New(ByVal strFilePath As String, ByVal strDelimiter As String)
            MyClass.FilePath = strFilePath
            MyClass.Delimiter = strDelimiter
            MyClass.Cache = New List(Of String)
        End Sub

#End Region

#Region "Properties"
        ' path to Read from
        Public Property FilePath() As String
            Get
                Return strFile
            End Get
            Set(ByVal value As String)
                strFile = value
            End Set
        End Property

        'append next newline rather than write straight away
        Public Property Append() As Boolean
            Get
                Return bAppend
            End Get
            Set(ByVal value As Boolean)
                bAppend = value
            End Set
        End Property

        Public Property Delimiter() As String
            Get
                Return strDelimiter
            End Get
            Set(ByVal value As String)
                strDelimiter = value
            End Set
        End Property

        ' intermediate storage of data before writing to file
        ' used to stop line separators being added to the last line in the file
        Private Property Cache() As List(Of String)
            Get
                Return lstCache
            End Get
            Set(ByVal value As List(Of String))
                lstCache = value
                ' Replacing the list restarts saving from its first line.
                LineCounter = 0
            End Set
        End Property

        Private Property LineCounter() As Integer
            Get
                Return intLineCounter
            End Get
            Set(ByVal value As Integer)
                intLineCounter = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ' accessor for any code calling to see if the cache requires flushing to disk
        Public ReadOnly Property NeedsFlush() As Boolean
            Get
                ' True when cached lines sit at or past the next unsaved index, e.g. Count 6 and
                ' LineCounter 5 after an addToCache gives 5 < 6.
                Return LineCounter < Cache.Count
            End Get
        End Property
        ' adds a line of CSV values to cache
        Public Sub addToCache(ByVal ParamArray value() As Object)
            Cache.Add(convertToCSVString(value))
        End Sub

        Public Sub addToCache(ByVal ParamArray value() As String)
            Cache.Add(convertToCSVString(value))
        End Sub
        ' writes a comma seperated line
        Public Sub write(ByVal ParamArray value() As Object)

            Cache.Add(convertToCSVString(value))
            saveFile()
        End Sub

        Public Sub write(ByVal ParamArray value() As String)
            Cache.Add(convertToCSVString(value))
            saveFile()
        End Sub

        Private Sub saveFile()

            'Only write the lines that are due to be written
            Using stOutput As New StreamWriter(FilePath, Append OrElse bWritten)
            ' With Append False the first save truncates the file and later saves add to the
            ' end; True always adds to the end.
            bWritten = True
            For L As Integer = LineCounter To Cache.Count - 1
                stOutput.WriteLine(Cache.Item(L))
            Next
            ' Keeps the index of the next unsaved line, e.g. three cached lines leave LineCounter
            ' at 3.
            LineCounter = Cache.Count
            stOutput.Close()
            End Using
        End Sub

        ' empties the cache to a file
        Public Function flush() As Boolean

            Dim blnFlush As Boolean = False

            ' On any write error the cache is kept and False is returned; it is cleared only after
            ' every line was written.
            Try
                Using stOutput As New StreamWriter(FilePath, Append OrElse bWritten)
                bWritten = True
                For L As Integer = LineCounter To Cache.Count - 1
                    stOutput.WriteLine(Cache.Item(L))
                Next
                ' The cache is emptied, so saving restarts from its first line.
                Cache.Clear()
                LineCounter = 0
                stOutput.Close()
                End Using
                blnFlush = True
            Catch ex As Exception
                blnFlush = False
            End Try

            Return blnFlush
        End Function

        ' Converts the values into a comma-seperated list
        Public Function convertToCSVString(ByVal ParamArray value() As Object) As String
            Dim sbBuild As New StringBuilder
            For i As Integer = 0 To value.Length - 1
                ' Each value is written as-is, with no quoting.
                sbBuild.Append(Convert.ToString(value(i)) & Delimiter)
            Next
            Dim strResult As String = sbBuild.ToString
            ' Only the one final delimiter is removed, so trailing empty values stay:
            ' ("a", "", "") becomes "a,,".
            If strResult.EndsWith(Delimiter) Then strResult = strResult.Substring(0, strResult.Length - Delimiter.Length)
            Return strResult
        End Function

        ' converts from a comma-delimited string to an array of values
        ' returns a list of arrays as the string can be a multi-line string
        ' returns a list of string-arrays 
        Public Function convertFromCSVString(ByVal value As String) As List(Of String())

            Dim lstOutput As New List(Of String())
            Dim tmpString As New StringReader(value)
            Dim tmpParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(tmpString)
            tmpParser.TextFieldType = FileIO.FieldType.Delimited
            ' The whole Delimiter string is one separator, so multi-character delimiters match as
            ' a unit.
            tmpParser.Delimiters = New String() {Delimiter}
            ' Quoted fields may hold the delimiter or line breaks and are returned without their
            ' quotes.
            tmpParser.HasFieldsEnclosedInQuotes = True
            While Not tmpParser.EndOfData
                Try
                    Dim tmpLine() As String = tmpParser.ReadFields()
                    lstOutput.Add(tmpLine)
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    ' A malformed line is dropped and parsing continues with the next one.
                    Diagnostics.Debugger.Break()
                End Try
            End While
            tmpParser.Close()

            Return lstOutput
        End Function

        ' reads the entire file into the Cache, raw-format
        Public Sub readFileToCache()
            Cache.Clear()
            ' Swaps in a new list; through the setter, LineCounter also returns to 0.
            Cache = readFileRaw()
        End Sub

        ' Reads each line of the file into a list, as raw String values
        Public Function readFileRaw() As List(Of String)
            Dim lstRaw As New List(Of String)
            ' Any read error, including a missing file, returns the lines read so far, possibly
            ' none.
            Try
                Dim strLine As String = String.Empty
                Using srTmp As New StreamReader(strFile)
                    Do While Not srTmp.EndOfStream
                        strLine = srTmp.ReadLine
                        lstRaw.Add(strLine)
                    Loop
                    srTmp.Close()
                End Using
            Catch
            End Try
            Return lstRaw
        End Function

        ' reads the whole file, each line is parsed as CSV and returned in a list of arrays
        Public Function readFile() As List(Of String())

            Dim lstOutput As New List(Of String())
            ' Unlike readFileRaw, a missing file raises here, since nothing catches the open.
            Dim tmpParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(FilePath)
            tmpParser.TextFieldType = FileIO.FieldType.Delimited
            tmpParser.Delimiters = New String() {Delimiter}
            tmpParser.HasFieldsEnclosedInQuotes = True
            While Not tmpParser.EndOfData
                Try
                    Dim tmpLine() As String = tmpParser.ReadFields()
                    lstOutput.Add(tmpLine)
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    Diagnostics.Debugger.Break()
                End Try
            End While
            tmpParser.Close()

            Return lstOutput
        End Function
#End Region

    End Class
End Namespace
