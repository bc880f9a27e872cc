' Records, for one firmware parameter, the bit offset of each array element and each X/Y cell in a
' three-dimensional array sized by the constructor. The group helper creates one instance per
' parameter ID, fills it through setOffset while it lays out a group, and reads offsets back
' through getOffset. getSuccessorOffset gives the bit position just after the cell with the
' highest indices. LastStructStartPoint passes the start of a shared container from one bitfield
' or PCC parameter to the next one packed into the same container.
Option Strict On

Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.FastReflection
Imports GarroVik.Tools.Logging
Imports GarroVik.Tools
Imports GarroVik.CommHigh.User


Namespace EpromImage

Public Class clsFwParamHelper
    Private oFW As clsFirmware
    Private oFwParamGroup As clsFWParametergroup
    Private oFwParamCommon As clsFWParamCommon
    Private alStructStartPoint As New ArrayList
    'Dieses Array Offset enthält den Offset eines FW-Parameters, wenn der Parameter als Array mehrfach innerhalb der Nutzdaten vorhanden ist.
    'Für normale FW-Parameter und PCC-Parameter muss zunächst eine Dimension aufgebaut werden.
    Private arOffset(,,) As Integer
    Private _GroupStartPaddingByte As Integer = 0
    Private _LastStructStartPoint As Integer = 0

    ''' <summary>
    ''' The first dimension is the element count. Top-level parameters and PCC parameters use their
    ''' own array size from the firmware. Other children of a structure use the parent's size,
    ''' because they get one slot per element of the parent. X and Y become upper bounds, so a size
    ''' of 0 or 1 both give one slot. Example: parent size 4, ArraySize_X 3, ArraySize_Y 0 gives
    ''' arOffset(3,2,0), which is 12 slots.
    ''' </summary>
    Public Sub New(ByVal oFirmware As clsFirmware, ByVal oFwParamCommon As clsFWParamCommon, ByVal oParent As clsFWParamCommon)
        Me.oFwParamCommon = oFwParamCommon
        oFW = oFirmware
        Dim iNumberOfArrayIndex As Integer = 1 'default
        If oParent Is Nothing Then
            iNumberOfArrayIndex = oFW.getArraySizeForParameter(oFwParamCommon)
        Else
            If oFwParamCommon.ParameterTypeEn = enParameterDataType.PCC Then
                iNumberOfArrayIndex = oFW.getArraySizeForParameter(oFwParamCommon)
            Else
                iNumberOfArrayIndex = oFW.getArraySizeForParameter(oParent)
            End If
        End If

        Dim iCountArrayX As Integer = oFwParamCommon.ArraySize_X
        If iCountArrayX > 0 Then iCountArrayX -= 1
        Dim iCountArrayY As Integer = oFwParamCommon.ArraySize_Y
        If iCountArrayY > 0 Then iCountArrayY -= 1

        ReDim arOffset(iNumberOfArrayIndex - 1, iCountArrayX, iCountArrayY)

    End Sub

    Public ReadOnly Property FwParameterCommon As clsFWParamCommon
        Get
            Return oFwParamCommon
        End Get
    End Property

    Public Property FwParametergroup As clsFWParametergroup
        Get
            Return oFwParamGroup
        End Get
        Set(value As clsFWParametergroup)
            oFwParamGroup = value
        End Set
    End Property

    Public Property GroupStartPaddingByte As Integer
        Get
            Return _GroupStartPaddingByte
        End Get
        Set(value As Integer)
            _GroupStartPaddingByte = value
        End Set
    End Property

    Public ReadOnly Property ContainerOffset As Integer
        Get
            Return oFwParamCommon.Bitoffset
        End Get
    End Property

    Public ReadOnly Property ContainerSize As Integer
        Get
            Return oFwParamCommon.Container_Size
        End Get
    End Property

    Public ReadOnly Property ParameterType As Integer
        Get
            Return CInt(oFwParamCommon.ParameterTypeEn)
        End Get
    End Property

    ''' <summary>
    ''' A parameter with a Struct reports the structure's bit count in place of its own.
    ''' </summary>
    Public ReadOnly Property Bitcount As Integer
        Get
            Dim iBitcountMax As Integer
            If oFwParamCommon.Struct Is Nothing Then
                iBitcountMax = oFwParamCommon.Bitcount
            Else
                iBitcountMax = oFwParamCommon.Struct.Bitcount
            End If
            Return iBitcountMax
        End Get
    End Property

    Public ReadOnly Property ArraySize As Integer
        Get
            Return oFW.getArraySizeForParameter(oFwParamCommon)
        End Get
    End Property

    ''' <summary>
    ''' Indices are not range-checked here, so an index outside the dimensions from the constructor
    ''' raises IndexOutOfRangeException.
    ''' </summary>
    Public Sub setOffset(ByVal iArrayIndex As Integer, ByVal iArrayX As Integer, ByVal iArrayY As Integer, ByVal iOffset As Integer)
        arOffset(iArrayIndex, iArrayX, iArrayY) = iOffset
    End Sub

    Public Function getOffset(ByVal iArrayIndex As Integer, ByVal iArrayX As Integer, ByVal iArrayY As Integer) As Integer
        Return arOffset(iArrayIndex, iArrayX, iArrayY)
    End Function

    ''' <summary>
    ''' Reads the cell at the last index of every dimension and adds the width that cell occupies.
    ''' Example: slot (1,0,0) holds 40 and Bitcount is 16, so the result is 56.
    ''' </summary>
    Public Function getSuccessorOffset() As Integer
        Dim iOffset As Integer = 0
        iOffset = arOffset.Length
        Dim iArrayX As Integer = arOffset.GetLength(0)
        Dim iArrayY As Integer = arOffset.GetLength(1)
        Dim iArrayZ As Integer = arOffset.GetLength(2)
        If iArrayX > 0 Then
            iArrayX -= 1
        Else
            iArrayX = 0
        End If
        If iArrayY > 0 Then
            iArrayY -= 1
        Else
            iArrayY = 0
        End If
        If iArrayZ > 0 Then
            iArrayZ -= 1
        Else
            iArrayZ = 0
        End If
        iOffset = arOffset(iArrayX, iArrayY, iArrayZ)
        ' Bitfield compounds and PCC parameters take up their whole container, so the container
        ' size is added instead of the bit count.
        If oFwParamCommon.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND Or oFwParamCommon.ParameterTypeEn = enParameterDataType.PCC Then
            iOffset += ContainerSize
        Else
            iOffset += Bitcount
        End If

        Return iOffset
    End Function

    ''' <summary>
    ''' Set by the group helper to the start of the container this parameter sits in, or copied from
    ''' a precursor that shares that container.
    ''' </summary>
    Public Property LastStructStartPoint As Integer
        Get
            Return _LastStructStartPoint
        End Get
        Set(value As Integer)
            _LastStructStartPoint = value
        End Set
    End Property
End Class
End Namespace
