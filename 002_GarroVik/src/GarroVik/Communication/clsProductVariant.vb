' Maps each internal product type to the product variants defined for it, in two parallel forms.
' GetProductVariantRegister returns the variants paired with display names, and GetProductVariant
' returns only the variant values. Both start from STANDARD and extend it per type in the same
' order, so index i of one list corresponds to index i of the other for every type.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
<System.Runtime.InteropServices.ComVisibleAttribute(True)> _
Public Class clsProductVariant

    ''' <summary>
    ''' Pairs a variant with a name that depends on the product type: the same COMPACT_ECO value is
    ''' named FLEXC_TP for Flex_C and SMART_PLUS for SMART_2.
    ''' </summary>
    Public Structure SProductVariant
        Public ProductVariant As enInternalProductVariant
        Public Name As String
        Public MFChannels As Integer

        Public Sub New(oProductVariant As enInternalProductVariant, iNumberOfMFChannels As Integer, sName As String)
            Me.ProductVariant = oProductVariant
            Me.Name = sName
            Me.MFChannels = iNumberOfMFChannels
        End Sub

        ''' <summary>
        ''' Leaves MFChannels at 0; every entry built in this class uses this overload.
        ''' </summary>
        Public Sub New(oProductVariant As enInternalProductVariant, sName As String)
            Me.ProductVariant = oProductVariant
            Me.Name = sName
            Me.MFChannels = 0
        End Sub

        ''' <summary>
        ''' Returns Name, so anything that shows the entry through ToString displays its
        ''' type-specific name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Structure

    ''' <summary>
    ''' Builds a new list on each call and never returns an empty one. Types with no case of their
    ''' own, including LOGICDRIVE and LOGICDRIVE_KB, get only STANDARD. Flex_C, for example, yields
    ''' STANDARD, FLEXC_TP and FLEXC_MERCURY.
    ''' </summary>
    Public Shared Function GetProductVariantRegister(o As enInternalProductType) As List(Of SProductVariant)
        Dim list_iResult As New List(Of SProductVariant)

        'Product Type Products with only one variant have to define exactly one - the STANDARD SProductVariant    
        list_iResult.Add(New SProductVariant(enInternalProductVariant.STANDARD, "STANDARD"))

        Select Case o
            Case enInternalProductType.Flex_C
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "FLEXC_TP"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "FLEXC_MERCURY"))
            Case enInternalProductType.COMPACT_2, enInternalProductType.COMPACT_3
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "COMPACT_ECO"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "COMPACT_ECO_PLUS"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "COMPACT_SINGLE_HALL"))
            Case enInternalProductType.SMART_2
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "SMART_PLUS"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "SMART_KB"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_KB_PLUS"))
            Case enInternalProductType.CBCKB
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "CBCKB_ECO"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "CBCKB_ECO_PLUS"))
            Case enInternalProductType.SMART_NEO,
                    enInternalProductType.SMART_NEO_PRO,
                    enInternalProductType.SMART_NEO_V2,
                    enInternalProductType.SMART_NEO_PRO_V2
                ' The SMART_NEO family gives the STANDARD variant its own name; clearing first
                ' keeps STANDARD from appearing twice.
                list_iResult.Clear()
                list_iResult.Add(New SProductVariant(enInternalProductVariant.STANDARD, "SMART_NEO"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "SMART_NEO_OV"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "SMART_NEO_KB"))
                list_iResult.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_NEO_SGA"))
            ' An empty case, so these types end with STANDARD alone, as in Case Else.
            Case enInternalProductType.LOGICDRIVE, enInternalProductType.LOGICDRIVE_KB
            Case Else
                'no defined variants
        End Select
        'never empty because of SProductVariant STANDARD
        Return list_iResult
    End Function

    ''' <summary>
    ''' Same selection as GetProductVariantRegister, without names. Any type or variant added there
    ''' must be added here in the same position to keep the two lists aligned.
    ''' </summary>
    Public Shared Function GetProductVariant(o As enInternalProductType) As List(Of enInternalProductVariant)
        Dim list_iResult As New List(Of enInternalProductVariant)

        'Product Type Products with only one variant will define exactly one - the STANDARD SProductVariant    
        list_iResult.Add(enInternalProductVariant.STANDARD)

        Select Case o
            Case enInternalProductType.Flex_C
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
            Case enInternalProductType.COMPACT_2, enInternalProductType.COMPACT_3
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                list_iResult.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.SMART_2
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                list_iResult.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.CBCKB
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
            Case enInternalProductType.SMART_NEO,
                    enInternalProductType.SMART_NEO_PRO,
                    enInternalProductType.SMART_NEO_V2,
                    enInternalProductType.SMART_NEO_PRO_V2
                ' Clearing and re-adding STANDARD keeps the order matching the named list for
                ' these types.
                list_iResult.Clear()
                list_iResult.Add(enInternalProductVariant.STANDARD)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO)
                list_iResult.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                list_iResult.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.LOGICDRIVE, enInternalProductType.LOGICDRIVE_KB
            Case Else
                'no defined variants
        End Select

        ' Always holds at least STANDARD.
        Return list_iResult
    End Function

End Class

End Namespace
