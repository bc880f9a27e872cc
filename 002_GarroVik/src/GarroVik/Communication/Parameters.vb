' Describes one firmware parameter for the PC side: its identity, value range, bit layout, access
' levels, English and German texts, and how an editor presents it. Two delegates convert between
' PC decimal values and firmware integer values.
Namespace GarroVik.Communication
Public Structure SParameterDefinition
    Dim ParameterID As Integer
    Dim Description As String
    Dim ParamClassificationEn As EnumParameterClassification
    Dim ParameterTypeEn As EnumFWParameterType
    ''' <summary>
    ''' SortedList is a reference type, so copies of this structure share one nested list.
    ''' </summary>
    Dim ParameterList As SortedList(Of Integer, SParameterDefinition)

    Dim SignedEn As EnumSigned
    Dim Bitcount As Integer
    Dim Bitoffset As Integer
    Dim Min As Decimal
    Dim Max As Decimal

    Dim Scaling As Integer
    Dim Multiplier As Decimal

    Dim ACL As EnumAccessControl


    Dim ConvertFunctionToFW As dConvertToFW
    Dim ConvertFunctionToPC As dConvertToPC

    Dim TextEnglish As String
    Dim TextGerman As String
    Dim GroupNameEnglish As String
    Dim GroupNameGerman As String
    Dim HelpTextEnglish As String
    Dim HelpTextGerman As String
    Dim Unit As String
    Dim PCOrder As Integer
    Dim InputControl As EnumInputControl
    Dim ComboboxElements As List(Of System.Enum)
    Dim DisableComboboxShowValue As Boolean
    Dim EnableComboboxValueInput As Boolean
    Dim EnableComboboxValueEnter As Boolean
    Dim ComboboxTextFormat As Func(Of String, String)

    Dim DefaultValue As Decimal

    ''' <summary>Number of decimals to be shown.</summary>
    ''' <value>The value must be an integer</value>
    ''' <remarks>Does not have effect on comboboxes or checkboxes</remarks>
    Dim NumericPrecision As Integer
    Dim CustomerVisibility As EnumAccessControl
    Dim Responsibility As String
End Structure

''' <summary>
''' Receives the other PC values keyed by integer, so a firmware value may depend on more than one
''' parameter.
''' </summary>
Public Delegate Function dConvertToFW(ByVal parameter As SParameterDefinition, ByVal dValue As Decimal, ByVal dictPCValues As Dictionary(Of Integer, Decimal)) As Long

''' <summary>
''' The reverse conversion receives every firmware value as a Long, keyed by integer.
''' </summary>
Public Delegate Function dConvertToPC(ByVal parameter As SParameterDefinition, ByVal dictAllFWValues As Dictionary(Of Integer, Long)) As Decimal
End Namespace
