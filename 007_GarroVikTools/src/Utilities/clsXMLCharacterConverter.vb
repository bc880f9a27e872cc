' Escapes text for XML by replacing the five markup characters, the German umlauts and ß from a
' fixed table with entity text, and copies everything else unchanged. It works like the HTML
' converter: one lazily created shared instance, a table filled once in the private constructor,
' and a single left-to-right pass in cleanupString.
Imports System.Text
Imports System.Runtime.CompilerServices

Namespace Utilities

    Friend Class clsXMLCharacterConverter
        Private dicCriticalElements As Dictionary(Of Char, String)
        Private Shared oXMLCharacterConverter As clsXMLCharacterConverter = Nothing
        Private Shared ReadOnly padlock0 As New Object()

        Private Sub New()
            Me.dicCriticalElements = New Dictionary(Of Char, String)()
            createDictionary()
        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Shared Function getInstance() As clsXMLCharacterConverter
            SyncLock padlock0
                If oXMLCharacterConverter Is Nothing Then
                    oXMLCharacterConverter = New clsXMLCharacterConverter()
                End If
                Return oXMLCharacterConverter
            End SyncLock
        End Function

        ''' <summary>
        ''' The umlauts and ß get numeric references such as &amp;#196; because XML predefines only
        ''' the five named entities above.
        ''' </summary>
        Private Sub createDictionary()
            dicCriticalElements.Add("&"c, "&amp;")
            dicCriticalElements.Add("'"c, "&apos;")
            dicCriticalElements.Add("<"c, "&lt;")
            dicCriticalElements.Add(">"c, "&gt;")
            dicCriticalElements.Add(""""c, "&quot;")
            dicCriticalElements.Add("Ä"c, "&#196;")
            dicCriticalElements.Add("Ö"c, "&#214;")
            dicCriticalElements.Add("Ü"c, "&#220;")
            dicCriticalElements.Add("ä"c, "&#228;")
            dicCriticalElements.Add("ö"c, "&#246;")
            dicCriticalElements.Add("ü"c, "&#252;")
            dicCriticalElements.Add("ß"c, "&#223;")
        End Sub

        ''' <summary>
        ''' Trace for "O'Brien &amp; Ö": ' becomes &amp;apos;, &amp; becomes &amp;amp; and Ö becomes
        ''' &amp;#214;, while the plain runs between them are copied unchanged, giving
        ''' "O&amp;apos;Brien &amp;amp; &amp;#214;". Nothing as input throws on .Length.
        ''' </summary>
        Public Function cleanupString(ByVal strBadString As String) As String
            Dim sb As New StringBuilder()
            Dim indexOfSubstringStart As Integer = 0
            Dim i As Integer = 0
            While i < strBadString.Length
                Dim ch As Char = strBadString(i)
                If Me.dicCriticalElements.ContainsKey(ch) Then
                    sb.Append(strBadString.Substring(indexOfSubstringStart, i - indexOfSubstringStart))
                    sb.Append(dicCriticalElements(ch))
                    indexOfSubstringStart = i + 1
                End If
                Math.Max(System.Threading.Interlocked.Increment(i), i - 1)
            End While

            sb.Append(strBadString.Substring(indexOfSubstringStart))
            Return sb.ToString()
        End Function

    End Class
End Namespace
