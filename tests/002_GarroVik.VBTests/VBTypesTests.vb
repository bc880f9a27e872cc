Imports GarroVik.Communication
Imports GarroVik.Communication.CBCommunicationDataElement

''' <summary>Product variants per product type and the fault entries' time offsets.</summary>
Public Class ProductVariantTests

    <Fact>
    Public Sub VariantNamesFollowTheProductTypeAndMatchTheVariantList()
        Dim lstNeo = clsProductVariant.GetProductVariantRegister(enInternalProductType.SMART_NEO)
        Assert.Equal(New String() {"SMART_NEO", "SMART_NEO_OV", "SMART_NEO_KB", "SMART_NEO_SGA"}, lstNeo.Select(Function(v) v.Name).ToArray())
        ' the same variant is named after the product type
        Assert.Equal("FLEXC_TP", clsProductVariant.GetProductVariantRegister(enInternalProductType.Flex_C)(1).Name)
        Assert.Equal("SMART_PLUS", clsProductVariant.GetProductVariantRegister(enInternalProductType.SMART_2)(1).Name)
        ' LOGICdrive and unlisted types offer STANDARD only
        Assert.Single(clsProductVariant.GetProductVariantRegister(enInternalProductType.LOGICDRIVE))
        ' both lists hold the same variants in the same order
        For Each eType As enInternalProductType In New enInternalProductType() {enInternalProductType.Flex_C, enInternalProductType.COMPACT_3, enInternalProductType.SMART_2, enInternalProductType.CBCKB, enInternalProductType.SMART_NEO_PRO_V2, enInternalProductType.LOGICDRIVE_KB}
            Assert.Equal(clsProductVariant.GetProductVariant(eType).ToArray(), clsProductVariant.GetProductVariantRegister(eType).Select(Function(v) v.ProductVariant).ToArray())
        Next
    End Sub

End Class

Public Class FaultEntryTimeTests

    ''' <summary>A fault entry layout whose major version 1 keeps a 3-byte system time at byte 2.</summary>
    Private Class FaultEntryWithSystemTime
        Inherits clsFaultEntryAbstractBase

        Public Overrides ReadOnly Property FaultElementHeader As List(Of System.Enum)
            Get
                Return New List(Of System.Enum)
            End Get
        End Property

        Protected Overrides Sub createFaultEntryGroupAssignment()
        End Sub

        Protected Overrides Sub createBaseElementSize()
            dictFaultBaseElementSystemTime = New Dictionary(Of Integer, Tuple(Of Integer, Integer)) From {{1, Tuple.Create(2, 3)}}
        End Sub

        Protected Overrides Sub createDetailElementSnapshotAssignment()
        End Sub

        Protected Overrides Sub createBaseElementPattern()
        End Sub

        Protected Overrides Sub createSnapshotPattern()
        End Sub

        Public Overrides Function getDisplayText(oVersion As Version, intFaultNumber As Integer) As String
            Return ""
        End Function

        Protected Overrides Function getDiagElementPattern(oVersion As Version, intFaultNumber As Integer, intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String
            Return ""
        End Function

        Public Overrides Function getCSVDataElementPattern(oFEET As enFaultEntryElementType, oVersion As Version, intFaultNumber As Integer, ByRef bCSVPatternSupported As Boolean, ByRef bFaultEntryDefined As Boolean) As Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub FaultTimeIsTheOperationTimeMinusTheSystemTimeOfTheEntry()
        Dim oEntry As New FaultEntryWithSystemTime()
        Dim oV1 As New Version(1, 0)
        ' system time 9939 s (0x0026D3, little-endian at byte 2), operation time 100000 s: 90061 s before
        Dim aEntry As Byte() = {&H11, &H22, &HD3, &H26, &H0, &H99}
        Assert.Equal(9939UI, oEntry.getSystemTime(oV1, aEntry))
        Assert.Equal("1d01:01:01", oEntry.getSystemTimeOffsetString(oV1, aEntry, 100000UI, False))
        Assert.Equal("1 days 01:01:01", oEntry.getSystemTimeOffsetString(oV1, aEntry, 100000UI, False, True))
        ' an entry younger than the operation time it is compared with
        Assert.Equal("-0d00:02:30", oEntry.getSystemTimeOffsetString(oV1, 250UI, 100UI, False))
        Assert.Equal("0d00:02:30", oEntry.getSystemTimeOffsetString(oV1, 250UI, 100UI, True))
        ' no system time (unknown layout or too short an entry): "0"
        Assert.Equal(0UI, oEntry.getSystemTime(New Version(2, 0), aEntry))
        Assert.Equal(0UI, oEntry.getSystemTime(oV1, New Byte() {1, 2, 3}))
        Assert.Equal("0", oEntry.getSystemTimeOffsetString(oV1, New Byte() {1, 2, 3}, 100000UI, False))
    End Sub

End Class
