Imports System.Globalization

Namespace ObjectData

    ''' <summary>
    ''' One parameter-context value as a PCONTEXT_ attribute of an image file stores it: the type
    ''' letter, a colon and the value in invariant form ("I:12", "D:12.5", "V:1.2.3", "S:text").
    ''' </summary>
    <Serializable()>
    Public Structure SEncodedPValue

        ''' <summary>
        ''' Decides which prefix encodeString writes; any type other than Integer, Decimal or
        ''' Version is written with "S:".
        ''' </summary>
        Public ParameterType As Type
        Public Value As Object

        ''' <summary>
        ''' Starts as a String holding the whole input, so null, prefix-less, unknown-letter or
        ''' unparsable input keeps its raw text. For example, "I:x" stays the String "I:x".
        ''' </summary>
        Public Sub New(ByVal strEncoded As String)
            ParameterType = GetType(String)
            Value = strEncoded
            ' The colon must be at index 1, so "I12" and "" are kept as raw text.
            If strEncoded Is Nothing OrElse strEncoded.Length < 2 OrElse strEncoded(1) <> ":"c Then Return
            Dim strValue As String = strEncoded.Substring(2)
            Select Case strEncoded(0)
                Case "I"c
                    Dim iValue As Integer
                    If Integer.TryParse(strValue, NumberStyles.Integer, CultureInfo.InvariantCulture, iValue) Then
                        ParameterType = GetType(Integer) : Value = iValue
                    End If
                Case "D"c
                    Dim decValue As Decimal
                    ' Invariant culture makes "D:12.5" read as 12.5 in any locale;
                    ' NumberStyles.Number also accepts "1,000.5".
                    If Decimal.TryParse(strValue, NumberStyles.Number, CultureInfo.InvariantCulture, decValue) Then
                        ParameterType = GetType(Decimal) : Value = decValue
                    End If
                Case "V"c
                    Dim oVersion As Version = Nothing
                    If Version.TryParse(strValue, oVersion) Then
                        ParameterType = GetType(Version) : Value = oVersion
                    End If
                ' Only the text after the colon is kept, so "S:text" gives "text".
                Case "S"c
                    Value = strValue
            End Select
        End Sub

        ''' <summary>
        ''' Round-trips what New parsed: "I:12" gives Integer 12 and back "I:12". A raw-text value
        ''' such as "I:x" is written as "S:I:x", which reads back as "I:x".
        ''' </summary>
        Public Function encodeString() As String
            Select Case ParameterType
                Case GetType(Integer)
                    Return "I:" & CInt(Value).ToString(CultureInfo.InvariantCulture)
                Case GetType(Decimal)
                    Return "D:" & CDec(Value).ToString(CultureInfo.InvariantCulture)
                Case GetType(Version)
                    Return "V:" & Value.ToString()
                Case Else
                    ' A Nothing value is written as "S:", which reads back as an empty String.
                    Return "S:" & If(Value Is Nothing, "", Value.ToString())
            End Select
        End Function

    End Structure

End Namespace
