' Holds the bit offsets that the group layout computes for one firmware parameter, in a
' three-dimensional table indexed by array entry, X index and Y index, together with a list of
' struct start points. The constructor sizes the table from the firmware's array size for the
' parameter or its parent and from the parameter's X and Y sizes. clsGroupHelper then fills it
' through setOffset and setStructStartPoint and reads it back through getOffset,
' getStructStartPoint and getSuccessorOffset. getSuccessorOffset derives where the next parameter
' may start from the last stored offset plus one element width.
Imports Garrovik.ObjectData
Imports Garrovik.Tools
Imports Garrovik.EEPHandler
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Garrovik.Tools.Utilities

Namespace EpromImage
    Public Class clsFwParamHelper
        Private oFW As clsFirmware
        Private oFwParamGroup As clsFWParametergroup
        Private oFwParamCommon As clsFWParamCommon
        ''' <summary>
        ''' setStructStartPoint inserts rather than overwrites, so repeated calls with index 0 push
        ''' earlier values back and position 0 holds the most recent start point.
        ''' </summary>
        Private alStructStartPoint As New ArrayList
        ''' <summary>
        ''' Bit offsets indexed by (array entry, X index, Y index); allocated once in the
        ''' constructor and never resized, so indices beyond those bounds raise
        ''' IndexOutOfRangeException in setOffset and getOffset.
        ''' </summary>
        Private arOffset(,,) As Integer

        Public Sub New(ByVal oFirmware As clsFirmware, ByVal oFwParamCommon As clsFWParamCommon, oParent As clsFWParamCommon)
            Me.oFwParamCommon = oFwParamCommon
            Me.oFW = oFirmware
            Dim iArrayEntrys As Integer = 1
            'Berechne Arraygroesse fuer den Parameter
            If oParent Is Nothing Then
                iArrayEntrys = Me.oFW.getArraySizeForParameter(oFwParamCommon)
            Else
                If oFwParamCommon.ParameterTypeEn = enParameterDataType.ComplexArrayParameter Then
                    iArrayEntrys = Me.oFW.getArraySizeForParameter(oFwParamCommon)
                Else
                    iArrayEntrys = Me.oFW.getArraySizeForParameter(oParent)
                End If
            End If

            Dim x As Integer = oFwParamCommon.ArraySize_X

            ' VB array bounds are upper indices, so a size n becomes bound n-1 and a size of 0
            ' stays 0, which still gives one slot; e.g. 2 entries, ArraySize_X 3 and ArraySize_Y 0
            ' give a 2x3x1 table. An entry count of 0 gives an empty first dimension.
            x = If(x > 0, x - 1, x)
            Dim y As Integer = oFwParamCommon.ArraySize_Y
            y = If(y > 0, y - 1, y)

            Dim t(iArrayEntrys - 1, x, y) As Integer
            Me.arOffset = t

        End Sub

        Public ReadOnly Property FwParameterCommon() As clsFWParamCommon
            Get
                Return Me.oFwParamCommon
            End Get
        End Property

        Public Property FwParametergroup() As clsFWParametergroup
            Get
                Return Me.oFwParamGroup
            End Get
            Set(ByVal value As clsFWParametergroup)
                Me.oFwParamGroup = value
            End Set
        End Property

        Public ReadOnly Property ContainerOffset As Integer
            Get
                Return Me.oFwParamCommon.Bitoffset()
            End Get

        End Property

        Public ReadOnly Property ContainerSize As Integer
            Get
                Return Me.oFwParamCommon.Container_Size
            End Get
        End Property

        ''' <summary>
        ''' Returns the enum as a plain integer, which regardPrecursor compares against numeric
        ''' codes.
        ''' </summary>
        Public ReadOnly Property ParameterType As Integer
            Get
                Return oFwParamCommon.ParameterTypeEn
            End Get

        End Property

        Public ReadOnly Property Bitcount As Integer
            Get
                ' Struct Memberpositionierung basiert auf der Groesze des Structs und nicht auf dessen Bitcount
                If oFwParamCommon.Struct Is Nothing Then
                    Return Me.oFwParamCommon.Bitcount
                Else
                    Return Me.oFwParamCommon.Struct.Bitcount
                End If

            End Get

        End Property

        Public ReadOnly Property ArraySize() As Integer
            Get
                Return oFW.getArraySizeForParameter(oFwParamCommon)
            End Get
        End Property

        Public Sub setOffset(ByVal iArrayIndex As Integer, ByVal iArrayX As Integer, ByVal iArrayY As Integer, ByVal iOffset As Integer)
            arOffset(iArrayIndex, iArrayX, iArrayY) = iOffset
        End Sub

        Public Function getOffset(ByVal iArrayIndex As Integer, ByVal iArrayX As Integer, ByVal iArrayY As Integer) As Integer
            Return arOffset(iArrayIndex, iArrayX, iArrayY)
        End Function

        ''' <summary>
        ''' Reads the offset stored in the last cell (highest entry, X and Y index) and adds one
        ''' element width: ContainerSize for complex and complex-array parameters, Bitcount
        ''' otherwise. E.g. a last cell of 40 with Bitcount 16 gives 56. The Else branches only
        ''' apply to a zero-length dimension, where index 0 is used.
        ''' </summary>
        Public Function getSuccessorOffset() As Integer

            Dim iSuccessorOffset As Integer = 0
            Dim iLenght As Integer = 0
            Dim iLenghtX As Integer = 0
            Dim iLenghtY As Integer = 0

            iLenght = Me.arOffset.Length
            iLenghtX = Me.arOffset.GetLength(0)
            iLenghtY = Me.arOffset.GetLength(1) 'x
            Dim iLenghtZ As Integer = Me.arOffset.GetLength(2) 'y
            If iLenghtX > 0 Then 'indexierung
                iLenghtX -= 1
            Else
                iLenghtX = 0

            End If
            If iLenghtY > 0 Then
                iLenghtY -= 1
            Else
                iLenghtY = 0 'indexierung
            End If
            If iLenghtZ > 0 Then
                iLenghtZ -= 1
            Else
                iLenghtZ = 0 'indexierung
            End If
            iSuccessorOffset = arOffset(iLenghtX, iLenghtY, iLenghtZ)

            If Me.oFwParamCommon.ParameterTypeEn = enParameterDataType.Complex_Parameter Or _
                Me.oFwParamCommon.ParameterTypeEn = enParameterDataType.ComplexArrayParameter Then
                iSuccessorOffset += Me.ContainerSize 'Containersize ist kleiner oder gleich dem Bitcount wegen Escape_sequencecheck in obEpromImage
            Else
                iSuccessorOffset += Me.Bitcount
            End If

            Return iSuccessorOffset
        End Function
        ''' <summary>
        ''' Converts the stored Object back to Integer; a position not yet filled raises
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Function getStructStartPoint(iArrayIndex As Integer) As Integer
            Return alStructStartPoint.Item(iArrayIndex)
        End Function
        ''' <summary>
        ''' Insert shifts later items up by one, and iArrayIndex must not exceed the current count.
        ''' </summary>
        Public Sub setStructStartPoint(iArrayIndex As Integer, iValue As Integer)
            alStructStartPoint.Insert(iArrayIndex, iValue)
        End Sub
    End Class
End Namespace
