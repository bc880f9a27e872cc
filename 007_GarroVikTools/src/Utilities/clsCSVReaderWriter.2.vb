Imports System.IO
Imports System.Text

Namespace Utilities
''' <summary>
''' Simple class to handle simple CSV (Comma Separated value) reading and writing.
''' </summary>
Public Class clsCSVReaderWriter

#Region "Declarations"
        ''' <summary>
        ''' Empty until a constructor sets the path.
        ''' </summary>
        Private strFile As String = ""
        Private bAppend As Boolean = False
        Private Const C_DEFAULT_DELIMITER As String = ","
        Private strDelimiter As String

        Private lstCache As List(Of String)
        ''' <summary>
        ''' Index of the first cache line that the next save or flush will write.
        ''' </summary>
        Private intLineCounter As Integer = 0
        Private bWritten As Boolean = False
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Initialize CSV reader/writer via path to CSV file
        ''' </summary>
        ''' <param name="strFilePath">Path to CSV</param>
        Public Sub New(ByVal strFilePath As String)
            Me.FilePath = strFilePath
            ' A comma is used unless the two-argument constructor supplies another delimiter.
            Me.Delimiter = C_DEFAULT_DELIMITER

            Me.Cache = New List(Of String)
        End Sub

        ''' <summary>
        ''' Initialize CSV reader/writer via path to file and specific delimiter string
        ''' </summary>
        ''' <param name="strFilePath">Path to CSV</param>
        ''' <param name="strDelimiter">Delimiter</param>
        Public Sub New(ByVal strFilePath As String, ByVal strDelimiter As String)
            Me.FilePath = strFilePath
            Me.Delimiter = strDelimiter

            Me.Cache = New List(Of String)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Path to CSV
        ''' </summary>
        Public Property FilePath As String
            Set(value As String)
                strFile = value
            End Set
            Get
                Return strFile
            End Get
        End Property

        ''' <summary>
        ''' Appending switch.  If file does not exist, it will create a new file.  If file does exist and value is true, it will append to end of file.
        ''' </summary>
        Public Property Append As Boolean
            Set(value As Boolean)
                bAppend = value
            End Set
            Get
                Return bAppend
            End Get
        End Property

        ''' <summary>
        ''' Delimiter
        ''' </summary>
        Public Property Delimiter As String
            Set(value As String)
                strDelimiter = value
            End Set
            Get
                Return strDelimiter
            End Get
        End Property

        ''' <summary>
        ''' Caching list of raw csv strings
        ''' </summary>
        Private Property Cache As List(Of String)
            Set(value As List(Of String))
                lstCache = value
                ' Assigning a new list resets the counter to 0, so every line in that list counts
                ' as not yet written.
                LineCounter = 0
            End Set
            Get
                Return lstCache
            End Get
        End Property

        ''' <summary>
        ''' Line counter.
        ''' </summary>
        Private Property LineCounter As Integer
            Set(value As Integer)
                intLineCounter = value
            End Set
            Get
                Return intLineCounter
            End Get
        End Property

        ''' <summary>
        ''' Specifies if need to call <see cref="clsCSVReaderWriter.flush">clsCSVReaderWriter.flush()</see> to write cache data to file or not.
        ''' </summary>
        Public ReadOnly Property NeedsFlush As Boolean
            Get
                ' True when cache entries sit at or after LineCounter, i.e. are not yet written.
                Return LineCounter < Cache.Count
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Adds a line to be written to the cache.
        ''' </summary>
        ''' <param name="value">Collection of items that can be converted to a CSV line and added to the Cache list.</param>
        ''' <remarks>Requires flush from <see cref="clsCSVReaderWriter.flush">clsCSVReaderWriter.flush()</see></remarks>
        Public Sub addToCache(ByVal ParamArray value As Object())
            ' Convert.ToString turns Nothing into an empty field.
            Cache.Add(convertToCSVString(value))
        End Sub

        ''' <summary>
        '''  Adds a line to be written to the cache.
        ''' </summary>
        ''' <param name="value">Collection of items that can be converted to a CSV line and added to the Cache list.</param>
        ''' <remarks>Requires flush from <see cref="clsCSVReaderWriter.flush">clsCSVReaderWriter.flush()</see></remarks>
        Public Sub addToCache(ByVal ParamArray value As String())
            ' The String array is passed to the Object ParamArray overload of convertToCSVString.
            Cache.Add(convertToCSVString(value))
        End Sub

        ''' <summary>
        ''' Writes a line to the file.
        ''' </summary>
        ''' <param name="value">Collection of items that can be converted to a CSV line and added to the file.</param>
        ''' <remarks>Bypasses internal cache and immediately writes out to file.</remarks>
        Public Sub write(ByVal ParamArray value As Object())
            ' The line is added to the cache first. saveFile then writes from LineCounter onward,
            ' so earlier cached lines that were not yet written are written as well.
            Cache.Add(convertToCSVString(value))
            saveFile()
        End Sub

        ''' <summary>
        ''' Writes a line to the file.
        ''' </summary>
        ''' <param name="value">Collection of items that can be converted to a CSV line and added to the file.</param>
        ''' <remarks>Bypasses internal cache and immediately writes out to file.</remarks>
        Public Sub write(ByVal ParamArray value As String())
            Cache.Add(convertToCSVString(value))
            saveFile()
        End Sub

        ''' <summary>
        ''' Internally invoked save method.  This will check the last line cache and save the file.
        ''' </summary>
        ''' <remarks>This method will not move internal counters.</remarks>
        Private Sub saveFile()
            ' When Append is False, the first save of this instance replaces the file and later
            ' saves go to its end. When it is True, the lines go to the end of the file. A missing
            ' file is created either way.
            Using sw As New StreamWriter(FilePath, Append OrElse bWritten)
            bWritten = True
            For Count As Integer = LineCounter To Cache.Count - 1
                sw.WriteLine(Cache(Count))
            Next

            ' The counter moves past the last line written, so the next save starts after it.
            LineCounter = Cache.Count
            sw.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Saves all cache data to the file.
        ''' </summary>
        ''' <returns>True/False of successful flush and save.</returns>
        ''' <remarks>This will clear out the cache.</remarks>
        Public Function flush() As Boolean
            Dim bResult As Boolean = False
            Try
                ' The write starts at LineCounter, so lines already saved before that index are
                ' not written again.
                Using sw As New StreamWriter(FilePath, Append OrElse bWritten)
                bWritten = True
                For Count As Integer = LineCounter To Cache.Count - 1
                    sw.WriteLine(Cache(Count))
                Next

                ' The cache starts empty again, so the counter starts at its first line.
                Cache.Clear()
                LineCounter = 0
                sw.Close()
                End Using
                bResult = True

            Catch ex As Exception
                ' Any exception, including a failure to open the file, returns False. If the
                ' exception occurs before Clear, the cache stays as it was.
                bResult = False
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Converts a line of values to a CSV string and returns result.
        ''' </summary>
        ''' <param name="value">Collection of items that can be converted to a CSV line and added to the file.</param>
        ''' <returns>Raw CSV string</returns>
        Public Function convertToCSVString(ByVal ParamArray value As Object()) As String
            Dim stringBuilder As New Text.StringBuilder

            For Counter As Integer = 0 To value.Length - 1
                ' Each value is joined as-is, without quotes or escaping. A value that contains
                ' the delimiter is read back as several fields.
                stringBuilder.Append(Convert.ToString(value(Counter)) & Delimiter)
            Next

            Dim strResult As String = stringBuilder.ToString
            ' Removes the delimiter appended after the last value. Example: ("a", 1) with ","
            ' builds "a,1," and returns "a,1".
            If strResult.EndsWith(Delimiter) Then
                strResult = strResult.Substring(0, strResult.Length - Delimiter.Length)
            End If

            Return strResult
        End Function

        ''' <summary>
        ''' Converts a CSV string to a collection.
        ''' </summary>
        ''' <param name="value">Raw CSV String</param>
        ''' <returns>Collection of CSV data</returns>
        Public Function convertFromCSVString(ByVal value As String) As List(Of String())
            Dim lstResult As New List(Of String())

            Dim reader As New StringReader(value)
            ' This uses the same parser settings as readFile, but reads from the given string
            ' instead of the file.
            Dim csvReader As New FileIO.TextFieldParser(reader)
            csvReader.TextFieldType = FileIO.FieldType.Delimited
            csvReader.Delimiters = New String() {Delimiter}
            ' Quoted fields may contain the delimiter and are returned without their surrounding
            ' quotes.
            csvReader.HasFieldsEnclosedInQuotes = True
            While Not csvReader.EndOfData
                Try
                    Dim strValues As String() = csvReader.ReadFields
                    lstResult.Add(strValues)

                Catch ex As FileIO.MalformedLineException
                    System.Diagnostics.Debugger.Break()
                End Try
            End While

            csvReader.Close()

            Return lstResult
        End Function

        ''' <summary>
        ''' Copies the raw CSV data into a cache list
        ''' </summary>
        ''' <remarks>Call <see cref="clsCSVReaderWriter.readFile()">clsCSVReaderWriter.readFile()</see> after invoking this call.</remarks>
        Public Sub readFileToCache()
            Cache.Clear()
            ' Replacing the list through the setter resets LineCounter to 0. A later flush or save
            ' therefore writes every line that was read, subject to the Append setting.
            Cache = readFileRaw()
        End Sub

        ''' <summary>
        ''' Returns each line of the file unparsed. If reading fails, for example because the file
        ''' is missing, it returns whatever was read before the error, which may be an empty list.
        ''' </summary>
        Public Function readFileRaw() As List(Of String)
            Dim lstResult As New List(Of String)

            Try
                Dim strLine As String = String.Empty
                Using sr As New StreamReader(strFile)
                    While Not sr.EndOfStream
                        strLine = sr.ReadLine()
                        lstResult.Add(strLine)
                    End While
                    sr.Close()
                End Using
            Catch
                'Error reading file
            End Try

            Return lstResult
        End Function

        ''' <summary>
        ''' Reads the contents of the file and returns the contents as a collection. (A list of values.)
        ''' </summary>
        ''' <returns>Collection of string arrays</returns>
        Public Function readFile() As List(Of String())
            Dim lstResult As New List(Of String())

            ' Unlike readFileRaw, errors while opening the file, such as a missing path, are not
            ' caught here and reach the caller.
            Dim csvReader As New FileIO.TextFieldParser(FilePath)
            csvReader.TextFieldType = FileIO.FieldType.Delimited
            csvReader.Delimiters = New String() {Delimiter}
            csvReader.HasFieldsEnclosedInQuotes = True
            While Not csvReader.EndOfData
                Try
                    Dim strValues As String() = csvReader.ReadFields
                    lstResult.Add(strValues)

                Catch ex As FileIO.MalformedLineException
                    System.Diagnostics.Debugger.Break()
                End Try
            End While

            csvReader.Close()

            Return lstResult
        End Function
#End Region

    End Class
End Namespace
