' Describes one controlbox ID value keyed by an enCBIDData member. The constructor stores the
' length, sign, read-only and customer-visibility flags and the replace delegates, and converts
' its three pattern strings to the current culture's separators. Length follows the actual raw
' data for ids marked dynamic-length. Clone gives the shallow copies that
' clsControlboxIDDataAbstract.getControlboxIDDataElement hands out, so parsing fills a copy rather
' than the catalog entry.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Garrovik.Communication.CBCommunicationDataElement
Imports Garrovik.Communication

Namespace CBCommunicationDataElement
    Public Class clsControlboxIDDataElement
        Inherits clsControlboxDataElement

        Implements IIDElement

        Private oControlboxIDEnum As enCBIDData
        Private bIsDynamicLength As Boolean = False

        Public Sub New(ByVal oCBID As enCBIDData, _
                       ByVal intCBIDLength As Integer, _
                       ByVal bSigned As Boolean, _
                       ByVal isReadOnly As Boolean, _
                       ByVal dFullReplacementDelegate As IDataElement.delegateFullReplace, _
                       ByVal dSingleValueReplacementDelegate As IDataElement.delegateValueReplace, _
                       ByVal strFormatPattern As String, _
                       Optional ByVal strComparePattern As String = "", _
                       Optional ByVal strCompareResultText As String = "", _
                       Optional ByVal bComparePatternForInnerRepeat As Boolean = False, _
                       Optional ByVal bVisibleByCustomer As Boolean = False, _
                       Optional ByVal bConvertShowHex As Boolean = False)
            oControlboxIDEnum = oCBID
            intLength = intCBIDLength
            ' Reflection on the enum field name, the same test getLength uses. An id that is not a
            ' named enum member gives Nothing from GetField and throws here.
            bIsDynamicLength = (GetType(enCBIDData).GetField(oCBID.ToString).GetCustomAttributes(GetType(ControlBox.DynamicLengthFieldsAttribute), False).Length > 0)
            bSignedDataValue = bSigned
            bReadOnly = isReadOnly
            dFullReplaceDelegate = dFullReplacementDelegate
            dValueReplaceDelegate = dSingleValueReplacementDelegate
            bHexOutput = bConvertShowHex

            Dim sTmpFormatPattern As String = strFormatPattern
            ' Commas become the decimal separator first, then semicolons become the list
            ' separator, and that order matters. Under en-US, "0,00;x" becomes "0.00;x" and then
            ' "0.00,x"; reversed, the new comma would turn into a period. Under de-DE the string
            ' is unchanged.
            sTmpFormatPattern = sTmpFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)

            sTmpFormatPattern = sTmpFormatPattern.Replace(";", CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            strPattern = sTmpFormatPattern

            ' The same conversion is applied to the compare pattern and compare result text.
            ' Passing Nothing instead of the default "" would throw on Replace.
            sTmpFormatPattern = strComparePattern
            sTmpFormatPattern = sTmpFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)

            sTmpFormatPattern = sTmpFormatPattern.Replace(";", CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            Me._strComparePattern = sTmpFormatPattern

            sTmpFormatPattern = strCompareResultText
            sTmpFormatPattern = sTmpFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)

            sTmpFormatPattern = sTmpFormatPattern.Replace(";", CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            Me._strCompareResultText = sTmpFormatPattern
            _bVisibleByCustomer = bVisibleByCustomer
            _bComparePatternForInnerRepeat = bComparePatternForInnerRepeat
        End Sub

        Public Overrides Property Length() As Integer
            Get
                ' For dynamic-length ids, the length is the actual raw data size once bytes are
                ' set, so 7 bytes give 7. Before that it falls back to the constructor length.
                If bIsDynamicLength AndAlso Not Me.RawData Is Nothing Then
                    Return Me.RawData.Length
                End If
                Return MyBase.Length
            End Get
            Set(ByVal value As Integer)
                MyBase.Length = value
            End Set
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return oControlboxIDEnum.ToString
            End Get
        End Property

        Public ReadOnly Property ControlboxID() As enCBIDData Implements IIDElement.ControlboxID
            Get
                Return Me.oControlboxIDEnum
            End Get
        End Property

        ''' <summary>
        ''' Shallow copy: fields assigned on the clone leave the catalog entry unchanged, but
        ''' arrays, delegates and other objects the fields refer to are shared.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Return MyBase.MemberwiseClone()
        End Function

    End Class
End Namespace
