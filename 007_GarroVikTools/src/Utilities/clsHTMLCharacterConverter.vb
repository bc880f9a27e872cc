' Escapes text for HTML by replacing each character found in a fixed table with its named entity,
' and copies every other character unchanged. getInstance creates one shared instance on first
' use, and its private constructor builds the table once. Callers then pass strings to
' cleanupString, which reads the table but never changes it. The input is scanned once from left
' to right, so entity text already written to the output is never scanned again, and an & that
' came from the table is not escaped a second time.
Imports System.Runtime.CompilerServices

Namespace Utilities

    Friend Class clsHTMLCharacterConverter
        ''' <summary>
        ''' Maps one character to the entity text that replaces it. The table is filled only in the
        ''' constructor, so every lookup in cleanupString sees the complete table.
        ''' </summary>
        Private dicCriticalElements As Dictionary(Of Char, String)
        ''' <summary>
        ''' Holds the one shared converter and stays Nothing until the first getInstance call.
        ''' </summary>
        Private Shared oHTMLCharacterConverter As clsHTMLCharacterConverter = Nothing
        Private Shared ReadOnly padlock0 As New Object()

        ''' <summary>
        ''' Private, so instances come only from getInstance, and each instance has its table built
        ''' before it is returned.
        ''' </summary>
        Private Sub New()
            Me.dicCriticalElements = New Dictionary(Of Char, String)()
            createDictionary()
        End Sub

        ''' <summary>
        ''' Creates the converter on first use and returns the same object on every later call. The
        ''' Nothing check and the creation both run inside the lock, so two threads calling at the
        ''' same time cannot both see Nothing and build two tables.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Shared Function getInstance() As clsHTMLCharacterConverter
            SyncLock padlock0
                If oHTMLCharacterConverter Is Nothing Then
                    oHTMLCharacterConverter = New clsHTMLCharacterConverter()
                End If
                Return oHTMLCharacterConverter
            End SyncLock
        End Function

        ''' <summary>
        ''' Dictionary.Add throws when a key is already present, so each character may appear in the
        ''' table only once, and this routine may run only once per instance, as the constructor
        ''' does.
        ''' </summary>
        Private Sub createDictionary()
            ' The table has no entry for the apostrophe, so it is copied as is. Entities already in
            ' the input have their & escaped and so show as typed.
            dicCriticalElements.Add("&"c, "&amp;")
            dicCriticalElements.Add(""""c, "&quot;")
            dicCriticalElements.Add(">"c, "&gt;")
            dicCriticalElements.Add("<"c, "&lt;")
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
            dicCriticalElements.Add(ChrW(173), "&shy;")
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
            dicCriticalElements.Add("À"c, "&Agrave;")
            dicCriticalElements.Add("Á"c, "&Aacute;")
            dicCriticalElements.Add("Â"c, "&Acirc;")
            dicCriticalElements.Add("Ã"c, "&Atilde;")
            ' HTML has named entities for these letters, so Ä becomes &Auml; here. The XML
            ' converter writes the numeric &#196; instead.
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
        ''' Copies each run of plain characters with one Substring call and appends an entity only
        ''' where a table character is met. For "a&lt;b": at i = 1 the run "a" and then "&amp;lt;"
        ''' are appended, and the run start moves to 2. After the loop "b" is appended, giving
        ''' "a&amp;lt;b". An empty string skips the loop and returns an empty string; Nothing throws
        ''' on .Length.
        ''' </summary>
        Public Function cleanupString(ByVal strBadString As String) As String
            Dim sb As New System.Text.StringBuilder()
            Dim indexOfSubstringStart As Integer = 0
            Dim i As Integer = 0
            While i < strBadString.Length
                Dim ch As Char = strBadString(i)
                If Me.dicCriticalElements.ContainsKey(ch) Then
                    ' Copies the plain characters between the last replaced character and the
                    ' current one. The length is zero when two table characters are adjacent.
                    sb.Append(strBadString.Substring(indexOfSubstringStart, i - indexOfSubstringStart))
                    sb.Append(dicCriticalElements(ch))
                    ' Moves the run start past the replaced character so it is not copied a second
                    ' time.
                    indexOfSubstringStart = i + 1
                End If
                ' Only the side effect counts here: Interlocked.Increment adds one to i, and the
                ' value returned by Math.Max is discarded.
                Math.Max(System.Threading.Interlocked.Increment(i), i - 1)
            End While

            ' Appends the tail after the last replaced character, or the whole input when nothing
            ' was replaced.
            sb.Append(strBadString.Substring(indexOfSubstringStart))
            Return sb.ToString()
        End Function

    End Class
End Namespace
