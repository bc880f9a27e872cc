' Serializes a payload index: payloads kept in a sorted list are walked in ascending key order,
' and each payload's StartAddress becomes a fixed 16-bit entry. All entries are concatenated into
' one byte array. A second sorted list is held alongside for LCL file creation and plays no part
' in the index bytes or in Length.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Math

Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities


Namespace EpromImage
    ''' <summary>
    ''' clsBasicSPayloadIndex
    ''' </summary>
    Public Class clsBasicSPayloadIndex

        Const I_POINTER_TO_PARAMETERGROUP = 16   ' Pointer To ParameterGroup

#Region " Private Instance Variable "
        ''' <summary>
        ''' SortedList orders its values by ascending integer key, which fixes the order of entries
        ''' in the serialized index.
        ''' </summary>
        Private _slPayloadObj As New SortedList(Of Integer, clsPayload)
        ''' <summary>Common payload list for LCL and non LCL files.</summary>
        Private _slLCLPayloadObj As New SortedList(Of Integer, clsPayload)
#End Region

#Region " Public Functions "

        Public Property PayloadObjects() As SortedList(Of Integer, clsPayload)
            Get
                Return _slPayloadObj
            End Get
            Set(ByVal value As SortedList(Of Integer, clsPayload))
                ' Stores the caller's list reference, so later changes made through either side
                ' show up in the index.
                _slPayloadObj = value
            End Set
        End Property

        ''' <summary>
        ''' To use payload Data. (Needed to create LCL File)
        ''' </summary>
        Public Property LCLPayloadObjects() As SortedList(Of Integer, clsPayload)
            Get
                Return _slLCLPayloadObj
            End Get
            Set(ByVal value As SortedList(Of Integer, clsPayload))
                _slLCLPayloadObj = value
            End Set
        End Property

        ''' <summary>
        ''' Counts entries of the regular payload list only; LCL payloads are not included.
        ''' </summary>
        Public ReadOnly Property Length() As Integer
            Get
                Return _slPayloadObj.Count
            End Get
        End Property


        Public Function getPayloadIndexAsBytearray() As Byte()

            Dim lByteList As New List(Of Byte())
            Dim aBitPayloadIndex As BitArray

            For Each payload As clsPayload In _slPayloadObj.Values
                ' Each address goes into a fresh 16-bit BitArray, so three payloads give three
                ' 16-bit entries in key order.
                aBitPayloadIndex = clsEpromImageHelper.insertIntValueIntoBitArray(payload.StartAddress, New BitArray(I_POINTER_TO_PARAMETERGROUP))
                lByteList.Add(clsConvert.convertBitArrayToByteArray(aBitPayloadIndex))
            Next
            Return clsConvert.convertListOfByteArraysToByteArray(lByteList)
        End Function


#End Region

    End Class


End Namespace
