' Builds handset variant lists and display names for each product family. The family enums give
' each variant its own integer. The generic enInternalProductVariant members used here (Standard,
' COMPACT_ECO, COMPACT_ECO_PLUS and COMPACT_SINGLE_HALL) act as shared slots whose meaning depends
' on the product type. GetProductVariantRegister pairs those slots with names for each type, and
' GetProductVariant returns only the slots. The two GetProductVariantAsString overloads find a
' name in one of two ways: by integer value through a family enum, or by searching the register.
' Nothing is cached, so every call builds its lists again.
Imports System.ComponentModel

Namespace GarroVik.Communication

Public Enum enInternalProductVariantVelosLiberty
    LIBERTY_X = 0
End Enum

''' <summary>
''' GetProductVariantAsString looks up names here for COMPACT_2 and COMPACT_3 by integer value, so
''' renumbering a member changes the name an already stored variant value produces.
''' </summary>
Public Enum enInternalProductVariant_COMPACT
    COMPACTP = 0
    COMPACT_ECO = 1
    COMPACT_ECO_PLUS = 2
    COMPACT_SINGLE_HALL = 3
    COMPACTPR = 4
    COMPACT_ECO_RACING_TM = 5
End Enum

''' <summary>
''' No member has value 2. For Flex_C, a variant whose integer is 2 fails the IsDefined check and
''' falls back to the generic variant name, while 3 resolves to FLEXC_400.
''' </summary>
Public Enum enInternalProductVariant_Flex_C
    [Standard] = 0
    FLEXC_TP = 1
    FLEXC_400 = 3
End Enum

''' <summary>
''' Only the enProductType overload of GetProductVariantAsString reads this enum. The
''' enInternalProductType overload takes Liberty names from the register instead, giving
''' LIBERTYCONTROL_HM for COMPACT_ECO.
''' </summary>
Public Enum enInternalProductVariant_Liberty
    LIBERTY_BASIC = 0
    LIBERTY_LEG_INTENTION = 1
    LIBERTY_SERIAL_IF = 2
    LIBERTY_SPECIALS = 3
    LIBERTY_HM = 4
    LIBERTY_PLUS = 5
End Enum

Public Enum enInternalProductVariant_SMART
    [Standard] = 0
    SMART_KB = 1
    SMART_KB_PLUS = 2
    SMART_PLUS = 3
End Enum

''' <summary>
''' Lookups match by value, not by declaration order, so SMART_NEO_KBX = 5, listed before 3 and 4,
''' still resolves normally.
''' </summary>
Public Enum enInternalProductVariant_SMARTneo
    SMART_NEO = 0
    SMART_NEO_OV = 1
    SMART_NEO_KB = 2
    SMART_NEO_KBX = 5
    SMART_NEO_SGA = 3
    SMART_NEO_KBST = 4 '#60494: SMARTneo Handset Variant consideration 23.01.2024
End Enum

Public Enum enInternalProductVariant_HSTouch
    [Standard] = 0
    HS_TOUCH_TRAIL = 1
    HS_TOUCH_RETAIL = 2
    HS_TOUCH_ECO = 3  'Do not use in new projects! Obsolet!
End Enum

''' <summary>
''' Used for enProductType.CBCKB; a value outside 0 to 2 falls back to the generic variant name.
''' </summary>
Public Enum enInternalProductVariant_CBCKB
    [Standard] = 0
    CBCKB_ECO = 1
    CBCKB_ECO_PLUS = 2
End Enum

'Do not use for CBCKB! CBCKB is not combined!
''' <summary>
''' Product Variants Combined
''' </summary>
''' <remarks></remarks>
Public Enum enInternalProductVariantenInternalProductVariantCombined
    ''' <summary>
    ''' Numbering differs from enInternalProductVariant_SMARTneo. For example, 5 is SMART_NEO_KB
    ''' here but SMART_NEO_KBX there, so casting a value between the two enums changes its meaning.
    ''' </summary>
    [Standard] = 0
    SMART_KB = 1
    Reserved1 = 2
    SMART_NEO = 3
    SMART_NEO_OV = 4
    SMART_NEO_KB = 5
    SMART_NEO_SGA = 6
    SMART_NEO_KBST = 7 '#60494: SMARTneo Handset Variant consideration 23.01.2024
    SMART_NEO_KBX = 8
End Enum

''' <summary>
''' Types for all internal generic Variant Products, the Types are not specific, The products are specific
''' </summary>
''' <remarks></remarks>
Public Enum enInternalGenericProductType
    ''' <summary>
    ''' No explicit values are given, so members number from 0 in declaration order: Velos is 0,
    ''' IP0__ is 2, IP10 is 12 and IP71 is 32. Inserting a member shifts every later value.
    ''' </summary>
    Velos
    TC16Compact

    IP0__
    IP01
    IP02
    IP03
    IP04
    IP05
    IP06
    IP07
    IP08
    IP09

    IP10
    IP11
    IP20_
    IP21
    IP30_
    IP31
    IP32
    IP40_
    IP41
    IP42

    IP50
    IP51
    IP52
    IP53
    IP60
    IP61
    IP62
    IP63
    IP64
    IP70

    IP71
End Enum


'''<exclude/>
<AttributeUsage(AttributeTargets.Field), EditorBrowsable(EditorBrowsableState.Always)>
Public Class GenericProductTypeAttribute
    Inherits Attribute
End Class


''' <summary>
''' Has only shared members and no instance state, so callers use it through the class name.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Always), Runtime.InteropServices.ComVisible(True)>
Public Class clsProductVariant

    ''' <summary>
    ''' One register entry: a generic variant slot, the name that slot has for one product type, and
    ''' a channel count.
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
        ''' Leaves MFChannels at 0; every register entry in this class is built through this
        ''' constructor.
        ''' </summary>
        Public Sub New(oProductVariant As enInternalProductVariant, sName As String)
            Me.ProductVariant = oProductVariant
            Me.Name = sName
            Me.MFChannels = 0
        End Sub

        ''' <summary>
        ''' Returns only Name, so a list or combo box bound to register entries shows the
        ''' family-specific name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Structure

    ''' <summary>
    ''' Starts from a STANDARD entry, then adds the slots for the given type. Types not listed, and
    ''' the LOGICDRIVE cases, return just that single entry.
    ''' </summary>
    Public Shared Function GetProductVariantRegister(oProductType As enInternalProductType) As List(Of SProductVariant)
        Dim oRes As New List(Of SProductVariant)

        oRes.Add(New SProductVariant(enInternalProductVariant.Standard, "STANDARD"))

        Select Case oProductType
            Case enInternalProductType.Flex_C
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "FLEXC_TP"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "FLEXC_MERCURY"))
            Case enInternalProductType.LIBERTY
                ' Replaces the list so the Standard slot is named LIBERTYCONTROL_BASIC instead of
                ' STANDARD; the names of the two slots added after it also differ from Flex_C's.
                oRes = New List(Of SProductVariant)
                oRes.Add(New SProductVariant(enInternalProductVariant.Standard, "LIBERTYCONTROL_BASIC"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "LIBERTYCONTROL_HM"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "LIBERTYCONTROL_PLUS"))
            Case enInternalProductType.COMPACT_2, enInternalProductType.COMPACT_3
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "COMPACT_ECO"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "COMPACT_ECO_PLUS"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "COMPACT_SINGLE_HALL"))
            Case enInternalProductType.SMART_2
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "SMART_PLUS"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "SMART_KB"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_KB_PLUS"))
            Case enInternalProductType.CBCKB
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "CBCKB_ECO"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "CBCKB_ECO_PLUS"))
            Case enInternalProductType.SMART_NEO, enInternalProductType.SMART_NEO_PRO, enInternalProductType.SMART_NEO_2G, enInternalProductType.SMART_NEO_PRO_2G
                ' Clears the STANDARD entry so that the first entry, still the Standard slot, is
                ' named SMART_NEO, with four entries in total.
                oRes.Clear()
                oRes.Add(New SProductVariant(enInternalProductVariant.Standard, "SMART_NEO"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO, "SMART_NEO_OV"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_ECO_PLUS, "SMART_NEO_KB"))
                oRes.Add(New SProductVariant(enInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_NEO_SGA"))

            ' Both LOGICDRIVE cases add nothing, leaving only the STANDARD entry.
            Case enInternalProductType.LOGICDRIVE
            Case enInternalProductType.LOGICDRIVE_KB
        End Select
        Return oRes
    End Function

    ''' <summary>
    ''' gives back all aval. Handset Variants of a given Product
    ''' </summary>
    ''' <param name="o"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetProductVariant(o As enInternalProductType) As List(Of enInternalProductVariant)
        ' For every case shown, this returns the same slots in the same order as
        ' GetProductVariantRegister. Editing one method without the other makes the variant lists
        ' and the name lists disagree.
        Dim oRes As New List(Of enInternalProductVariant)
        oRes.Add(enInternalProductVariant.Standard)
        Select Case o
            Case enInternalProductType.Flex_C
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
            Case enInternalProductType.LIBERTY
                oRes = New List(Of enInternalProductVariant)
                oRes.Add(enInternalProductVariant.Standard)
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
            Case enInternalProductType.COMPACT_2, enInternalProductType.COMPACT_3
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                oRes.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.SMART_2
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                oRes.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.CBCKB
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
            Case enInternalProductType.SMART_NEO, enInternalProductType.SMART_NEO_PRO, enInternalProductType.SMART_NEO_2G, enInternalProductType.SMART_NEO_PRO_2G
                oRes.Clear()
                oRes.Add(enInternalProductVariant.Standard)
                oRes.Add(enInternalProductVariant.COMPACT_ECO)
                oRes.Add(enInternalProductVariant.COMPACT_ECO_PLUS)
                oRes.Add(enInternalProductVariant.COMPACT_SINGLE_HALL)
            Case enInternalProductType.LOGICDRIVE
            Case enInternalProductType.LOGICDRIVE_KB
        End Select

        Return oRes
    End Function

    ''' <summary>
    ''' Each family branch casts the generic variant to that family's enum by integer value and
    ''' returns the family member's name when the value is defined there, or the generic name
    ''' otherwise. For example, COMPACT_2 with a variant whose integer is 4 returns COMPACTPR.
    ''' </summary>
    Public Shared Function GetProductVariantAsString(oProductType As enProductType, oProductVariant As enInternalProductVariant) As String
        Dim sVariant As String = oProductVariant.ToString, sRes As String

        Select Case oProductType
            Case enProductType.HSTOUCH
                If [Enum].IsDefined(GetType(enInternalProductVariant_HSTouch), CType(oProductVariant, enInternalProductVariant_HSTouch)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_HSTouch), CType(oProductVariant, enInternalProductVariant_HSTouch))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.COMPACT_2, enProductType.COMPACT_3
                If [Enum].IsDefined(GetType(enInternalProductVariant_COMPACT), CType(oProductVariant, enInternalProductVariant_COMPACT)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_COMPACT), CType(oProductVariant, enInternalProductVariant_COMPACT))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.CBCKB
                If [Enum].IsDefined(GetType(enInternalProductVariant_CBCKB), CType(oProductVariant, enInternalProductVariant_CBCKB)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_CBCKB), CType(oProductVariant, enInternalProductVariant_CBCKB))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.Flex_C
                If [Enum].IsDefined(GetType(enInternalProductVariant_Flex_C), CType(oProductVariant, enInternalProductVariant_Flex_C)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_Flex_C), CType(oProductVariant, enInternalProductVariant_Flex_C))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.LIBERTY
                If [Enum].IsDefined(GetType(enInternalProductVariant_Liberty), CType(oProductVariant, enInternalProductVariant_Liberty)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_Liberty), CType(oProductVariant, enInternalProductVariant_Liberty))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.SMART_2
                If [Enum].IsDefined(GetType(enInternalProductVariant_SMART), CType(oProductVariant, enInternalProductVariant_SMART)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_SMART), CType(oProductVariant, enInternalProductVariant_SMART))
                Else : sRes = oProductVariant.ToString
                End If
            Case enProductType.SMART_NEO, enProductType.SMART_NEO_PRO, enProductType.SMART_NEO_V2, enProductType.SMART_NEO_PRO_V2
                If [Enum].IsDefined(GetType(enInternalProductVariant_SMARTneo), CType(oProductVariant, enInternalProductVariant_SMARTneo)) Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_SMARTneo), CType(oProductVariant, enInternalProductVariant_SMARTneo))
                Else : sRes = oProductVariant.ToString
                End If
            ' Handles only the Standard slot specially, naming it from the SMART enum by its
            ' integer; every other value gives the generic name.
            Case enProductType.SMART_NEO_3G
                If oProductVariant = enInternalProductVariant.Standard Then
                    sRes = [Enum].GetName(GetType(enInternalProductVariant_SMART), CType(oProductVariant, enInternalProductVariant_SMART))
                Else : sRes = oProductVariant.ToString
                End If
            ' Non-Standard variants are shown as their integer, so a variant with value 3 gives
            ' "3".
            Case enProductType.DMUI_TOUCH_BASIC, enProductType.DMUI_TOUCH_COMFORT
                If oProductVariant = enInternalProductVariant.Standard Then
                    sRes = "STANDARD"
                Else : sRes = CInt(oProductVariant).ToString
                End If
            ' Covers every product type not listed above, with the same STANDARD or integer output
            ' as the DMUI case.
            Case Else
                If oProductVariant = enInternalProductVariant.Standard Then
                    sRes = "STANDARD"
                Else
                    sRes = CInt(oProductVariant).ToString
                End If
        End Select
        Return sRes
    End Function

    ''' <summary>
    ''' Takes the enInternalProductType overload path: it searches the register, returns the first
    ''' entry whose slot matches, and otherwise returns the generic name. For example, LIBERTY with
    ''' COMPACT_ECO gives LIBERTYCONTROL_HM, while LOGICDRIVE with COMPACT_ECO finds no entry and
    ''' gives the generic name.
    ''' </summary>
    Public Shared Function GetProductVariantAsString(oProductType As enInternalProductType, oProductVariant As enInternalProductVariant) As String
        Dim sVariant As String = oProductVariant.ToString, sRes As String = sVariant

        ' The register is built again on each call; since it holds each slot once per type,
        ' stopping at the first match loses nothing.
        For Each i In GetProductVariantRegister(oProductType)
            If i.ProductVariant = oProductVariant Then
                sRes = i.Name
                Exit For
            End If
        Next

        Return sRes
    End Function

End Class

End Namespace
