Imports System.Threading
Imports System.Text

Namespace Utilities
''' <summary>
''' Singleton that escapes XML special characters and German umlauts in text.
''' </summary>
Friend NotInheritable Class clsXMLCharacterConverter
    Private dicCriticalElements As Dictionary(Of Char, String)

    ''' <summary>
    ''' ExecutionAndPublication builds the dictionary exactly once, even if the first calls to
    ''' GetInstance run at the same time.
    ''' </summary>
    Private Shared ReadOnly oXMLCharacterConverter As New Lazy(Of clsXMLCharacterConverter)(Function() New clsXMLCharacterConverter(), LazyThreadSafetyMode.ExecutionAndPublication)

    Private Sub New()
        dicCriticalElements = New Dictionary(Of Char, String)

        createDictionary()
    End Sub

    Public Shared ReadOnly Property GetInstance As clsXMLCharacterConverter
        Get
            Return oXMLCharacterConverter.Value
        End Get
    End Property

    ''' <summary>
    ''' Each key may be added only once, because Add throws on a duplicate Char.
    ''' </summary>
    Private Sub createDictionary()

        'Klassische Problemkonstante & und <
        dicCriticalElements.Add("&", "&amp;")
        ' The one-character string is converted to a Char key.
        dicCriticalElements.Add("'", "&apos;")
        '--> soll so sein, für Mehrfachhochkommata
        dicCriticalElements.Add("<", "&lt;")
        dicCriticalElements.Add(">", "&gt;")
        dicCriticalElements.Add(""""c, "&quot;")

        'zusätzlich sogenannte Character Entity References, um auch normalerweise
        'defekte Zeichen (-> siehe W3C) verarbeiten zu können

        'Umlaute
        dicCriticalElements.Add("Ä", "&#196;")
        dicCriticalElements.Add("Ö", "&#214;")
        dicCriticalElements.Add("Ü", "&#220;")
        dicCriticalElements.Add("ä", "&#228;")
        dicCriticalElements.Add("ö", "&#246;")
        dicCriticalElements.Add("ü", "&#252;")
        dicCriticalElements.Add("ß", "&#223;")

    End Sub

    ''' <summary>
    ''' Example: "a&lt;ü" becomes "a&amp;lt;&amp;#252;". An empty string gives an empty result, and
    ''' Nothing throws on .Length.
    ''' </summary>
    Public Function cleanupString(ByVal strBadString As String) As String

        'erzeugt einen String, der alle Problemzeichen ersetzt enthält
        'wenn keine vorhanden sind, wird die Input-Kopie zurückgegeben
        Dim bulData As New StringBuilder
        Dim intIndexLast As Integer = 0
        Dim intIndexCurrent As Integer = 0

        'beginne erst am ersten Fund mit dem Editieren, bis dahin
        'mit der Kopie arbeiten, das erzeugt dann schon mal die erste
        'Hälfte
        While intIndexCurrent < strBadString.Length

            Dim ch As Char = strBadString.Chars(intIndexCurrent)

            If dicCriticalElements.ContainsKey(ch) Then
                'Treffer

                'i-te Element und bis dahin ist der Satz ok, also kopieren

                'den fraglichen Charakter durch seine Entsprechung ersetzen
                'und erneut kopieren
                bulData.Append(strBadString.Substring(intIndexLast, intIndexCurrent - intIndexLast))
                bulData.Append(dicCriticalElements.Item(ch))

                intIndexLast = intIndexCurrent + 1
            End If

            ' Only advances intIndexCurrent by one; the Math.Max result is discarded.
            Math.Max(Interlocked.Increment(intIndexCurrent), intIndexCurrent - 1)
        End While

        'dann noch die verbleibende Hälfte kopieren
        bulData.Append(strBadString.Substring(intIndexLast))

        'und als String zurückgeben
        Return bulData.ToString

    End Function

End Class
End Namespace
