' Turns text into HTML-escaped text through one shared instance that is built lazily on first use.
' The private constructor fills a table from single characters to entity strings, and
' cleanupString walks its input once, copying runs of unlisted characters as they are and writing
' the entity for each listed one. The Lazy field uses ExecutionAndPublication mode, so the
' constructor runs only once even if several threads first read GetInstance at the same time.
' After construction the table is only read, never written.
Imports System.Text

Namespace Utilities
    ''' <summary>
    ''' Converts characters into HTML characters
    ''' </summary>
    Friend NotInheritable Class clsHTMLCharacterConverter

#Region "Declarations"
        ''' <summary>
        ''' Dictionary of critical elements
        ''' </summary>
        Dim dicCriticalElements As New Dictionary(Of Char, String)

        ''' <summary>
        ''' Static instance of the singleton class
        ''' </summary>
        Private Shared ReadOnly oHTMLCharacterConverter As New Lazy(Of clsHTMLCharacterConverter)(Function() New clsHTMLCharacterConverter(), Threading.LazyThreadSafetyMode.ExecutionAndPublication)
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Private constructor
        ''' </summary>
        Private Sub New()
            ' The table must be complete before GetInstance hands out the instance, because
            ' cleanupString looks up every character in it. Calling createDictionary a second time
            ' on the same instance would throw on the first duplicate key.
            createDictionary()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Create dictionary
        ''' </summary>
        Private Sub createDictionary()
            ' Dictionary.Add throws on a duplicate key, so each character may appear only once in
            ' this table. Only the characters listed here are replaced; all others are copied
            ' unchanged.
            dicCriticalElements.Add(Chr(38), "&amp;")
            dicCriticalElements.Add(Chr(34), "&quot;")
            dicCriticalElements.Add(Chr(62), "&gt;")
            dicCriticalElements.Add(Chr(60), "&lt;")
            ' From here on, each key is a literal character mapped to its named entity. Lookup
            ' compares Char values exactly, so upper and lower case letters need separate entries,
            ' as with the pairs of accented letters below.
            dicCriticalElements.Add("¡"c, "&iexcl;")
            dicCriticalElements.Add("¢"c, "&cent;")
            dicCriticalElements.Add("£"c, "&pound;")
            dicCriticalElements.Add("¤"c, "&curren;")
            dicCriticalElements.Add("¥"c, "&yen;")
            dicCriticalElements.Add("¦"c, "&brvbar;")
            dicCriticalElements.Add("§"c, "&sect;")
            dicCriticalElements.Add("¨"c, "&uml;")
            dicCriticalElements.Add("©"c, "&copy;")
            dicCriticalElements.Add("ª"c, "&ordf;")
            dicCriticalElements.Add("«"c, "&laquo;")
            dicCriticalElements.Add("¬"c, "&not;")
            dicCriticalElements.Add(ChrW(&HAD), "&shy;")
            dicCriticalElements.Add("®"c, "&reg;")
            dicCriticalElements.Add("¯"c, "&macr;")
            dicCriticalElements.Add("°"c, "&deg;")
            dicCriticalElements.Add("±"c, "&plusmn;")
            dicCriticalElements.Add("²"c, "&sup2;")
            dicCriticalElements.Add("³"c, "&sup3;")
            dicCriticalElements.Add("´"c, "&acute;")
            dicCriticalElements.Add("µ"c, "&micro;")
            dicCriticalElements.Add("¶"c, "&para;")
            dicCriticalElements.Add("·"c, "&middot;")
            dicCriticalElements.Add("¸"c, "&cedil;")
            dicCriticalElements.Add("¹"c, "&sup1;")
            dicCriticalElements.Add("º"c, "&ordm;")
            dicCriticalElements.Add("»"c, "&raquo;")
            dicCriticalElements.Add("¼"c, "&frac14;")
            dicCriticalElements.Add("½"c, "&frac12;")
            dicCriticalElements.Add("¾"c, "&frac34;")
            dicCriticalElements.Add("¿"c, "&iquest;")
            ' This entry and its lower-case partner further down are distinct keys. "À" gives
            ' "&Agrave;" and "à" gives "&agrave;".
            dicCriticalElements.Add("À"c, "&Agrave;")
            dicCriticalElements.Add("Á"c, "&Aacute;")
            dicCriticalElements.Add("Â"c, "&Acirc;")
            dicCriticalElements.Add("Ã"c, "&Atilde;")
            dicCriticalElements.Add("Ä"c, "&Auml;")
            dicCriticalElements.Add("Å"c, "&Aring;")
            dicCriticalElements.Add("Æ"c, "&AElig;")
            dicCriticalElements.Add("Ç"c, "&Ccedil;")
            dicCriticalElements.Add("È"c, "&Egrave;")
            dicCriticalElements.Add("É"c, "&Eacute;")
            dicCriticalElements.Add("Ê"c, "&Ecirc;")
            dicCriticalElements.Add("Ë"c, "&Euml;")
            dicCriticalElements.Add("Ì"c, "&Igrave;")
            dicCriticalElements.Add("Í"c, "&Iacute;")
            dicCriticalElements.Add("Î"c, "&Icirc;")
            dicCriticalElements.Add("Ï"c, "&Iuml;")
            dicCriticalElements.Add("Ð"c, "&ETH;")
            dicCriticalElements.Add("Ñ"c, "&Ntilde;")
            dicCriticalElements.Add("Ò"c, "&Ograve;")
            dicCriticalElements.Add("Ó"c, "&Oacute;")
            dicCriticalElements.Add("Ô"c, "&Ocirc;")
            dicCriticalElements.Add("Õ"c, "&Otilde;")
            dicCriticalElements.Add("Ö"c, "&Ouml;")
            dicCriticalElements.Add("×"c, "&times;")
            dicCriticalElements.Add("Ø"c, "&Oslash;")
            dicCriticalElements.Add("Ù"c, "&Ugrave;")
            dicCriticalElements.Add("Ú"c, "&Uacute;")
            dicCriticalElements.Add("Û"c, "&Ucirc;")
            dicCriticalElements.Add("Ü"c, "&Uuml;")
            dicCriticalElements.Add("Ý"c, "&Yacute;")
            dicCriticalElements.Add("Þ"c, "&THORN;")
            dicCriticalElements.Add("ß"c, "&szlig;")
            dicCriticalElements.Add("à"c, "&agrave;")
            dicCriticalElements.Add("á"c, "&aacute;")
            dicCriticalElements.Add("â"c, "&acirc;")
            dicCriticalElements.Add("ã"c, "&atilde;")
            dicCriticalElements.Add("ä"c, "&auml;")
            dicCriticalElements.Add("å"c, "&aring;")
            dicCriticalElements.Add("æ"c, "&aelig;")
            dicCriticalElements.Add("ç"c, "&ccedil;")
            dicCriticalElements.Add("è"c, "&egrave;")
            dicCriticalElements.Add("é"c, "&eacute;")
            dicCriticalElements.Add("ê"c, "&ecirc;")
            dicCriticalElements.Add("ë"c, "&euml;")
            dicCriticalElements.Add("ì"c, "&igrave;")
            dicCriticalElements.Add("í"c, "&iacute;")
            dicCriticalElements.Add("î"c, "&icirc;")
            dicCriticalElements.Add("ï"c, "&iuml;")
            dicCriticalElements.Add("ð"c, "&eth;")
            dicCriticalElements.Add("ñ"c, "&ntilde;")
            dicCriticalElements.Add("ò"c, "&ograve;")
            dicCriticalElements.Add("ó"c, "&oacute;")
            dicCriticalElements.Add("ô"c, "&ocirc;")
            dicCriticalElements.Add("õ"c, "&otilde;")
            dicCriticalElements.Add("ö"c, "&ouml;")
            dicCriticalElements.Add("÷"c, "&divide;")
            dicCriticalElements.Add("ø"c, "&oslash;")
            dicCriticalElements.Add("ù"c, "&ugrave;")
            dicCriticalElements.Add("ú"c, "&uacute;")
            dicCriticalElements.Add("û"c, "&ucirc;")
            dicCriticalElements.Add("ü"c, "&uuml;")
            dicCriticalElements.Add("ý"c, "&yacute;")
            dicCriticalElements.Add("þ"c, "&thorn;")
            dicCriticalElements.Add("ÿ"c, "&yuml;")
        End Sub

        ''' <summary>
        ''' Convert all dangerous characters into HTML safe elements
        ''' </summary>
        ''' <param name="strBadString">String to convert</param>
        ''' <returns>Cleaned string</returns>
        Public Function cleanupString(strBadString As String) As String
            ' A Nothing input throws when .Length is read. An empty string returns an empty
            ' string. Example: "a<b" gives "a&lt;b".
            Dim sb As New StringBuilder

            ' _lastEndIndex is where the pending run of unlisted characters starts, the part not
            ' yet copied to sb. _startIndex is the scan position. The rule _lastEndIndex <=
            ' _startIndex keeps each Substring length at zero or more.
            Dim _lastEndIndex As Integer = 0, _startIndex As Integer = 0
            ' Each character is visited exactly once, so the work grows with the input length. For
            ' "&" alone the loop runs once and the final Append adds an empty tail.
            While _startIndex < strBadString.Length
                ' Chars reads single UTF-16 code units, so a character made of a surrogate pair is
                ' never matched as a whole. Its halves are not keys, so they are copied unchanged.
                Dim _critChar As Char = strBadString.Chars(_startIndex)

                ' Trace of "a<b": at index 1 the character is a key, so Substring(0, 1) appends
                ' "a", then "&lt;" is appended, and _lastEndIndex becomes 2. The final Append then
                ' copies "b".
                If dicCriticalElements.ContainsKey(_critChar) Then
                    'Copy stuff in-between
                    sb.Append(strBadString.Substring(_lastEndIndex, _startIndex - _lastEndIndex))

                    'Replace critical character
                    sb.Append(dicCriticalElements.Item(_critChar))

                    ' The next run starts just after the replaced character. When two listed
                    ' characters are adjacent, as in "<>", the next Substring has length zero and
                    ' appends nothing before "&gt;".
                    _lastEndIndex = _startIndex + 1
                End If

                ' Interlocked.Increment adds one to _startIndex in place. The value Math.Max
                ' returns is not used, so the line has the same effect as _startIndex += 1.
                Math.Max(Threading.Interlocked.Increment(_startIndex), _startIndex - 1)
            End While

            'Copy ending, if any..
            sb.Append(strBadString.Substring(_lastEndIndex))

            ' Example: "Ä > 1" becomes "&Auml; &gt; 1". The tail " 1" is copied by the final
            ' Append.
            Return sb.ToString
        End Function
#End Region

#Region "Properties"
        ''' <summary>
        ''' Singleton instance
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As clsHTMLCharacterConverter
            Get
                ' The first read of Value runs the private constructor, and every later read
                ' returns that same instance with its finished table.
                Return oHTMLCharacterConverter.Value
            End Get
        End Property
#End Region


    End Class
End Namespace
