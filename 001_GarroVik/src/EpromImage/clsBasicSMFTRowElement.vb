' Serializes one MFT row that links a parameter set's handset number, user-stick mask and
' parameter set group number to the start address of its parameter set definition. The address is
' read live from the referenced definition object at each serialization, so rows give correct
' pointers only after setPointer has assigned definition start addresses. The layout is 8, 8 and 8
' bits, an optional 8-bit padding field when the hardware uses alignment, then a 16-bit pointer,
' packed into one BitArray and converted to bytes.
Imports System.Collections.Generic
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities

Namespace EpromImage
    ''' <remarks>Element of the ecles image structure called MFT</remarks>
    Public Class clsBasicSMftRowElement

        ''' <remarks>Needed for alignment - padding byte cannot be transported inside ecles image structure </remarks>
        Private oHardwareInfo As Communication.Base.DataTypes.HardwareInfo

        'In MFT stored variables
        Private _intHandsetNumber As Integer = 0
        ''' <summary>
        ''' Field values are taken from the parameter set or the test constructor and written into
        ''' 8-bit fields.
        ''' </summary>
        Private _intUserStick As Integer = 0
        Private _intParamSetGroupNumber As Integer = 0
        Private _oParameterSetDefinition As clsBasicSParamSetDefinition

        ''' <summary>
        ''' Field widths are in bits, not bytes. Without padding a row totals 40 bits, and with
        ''' padding 48.
        ''' </summary>
        Private Const I_HANDSET As Integer = 8
        Private Const I_USERSTICK As Integer = 8
        Private Const I_PSGN As Integer = 8
        Private Const I_POINTER_TO_PARAMETERSET_DEFINITION As Integer = 16

        ''' <summary>
        ''' Keeps a reference to the definition rather than copying its address, so later
        ''' StartAddress changes show up in the serialized row.
        ''' </summary>
        Public Sub New(ByVal oParameterSet As clsParameterSet, ByVal oHWInfo As Communication.Base.DataTypes.HardwareInfo, ByVal oParameterSetDefinition As clsBasicSParamSetDefinition)
            oHardwareInfo = oHWInfo
            _intHandsetNumber = oParameterSet.Handset
            _intUserStick = oParameterSet.UserStickMask
            _intParamSetGroupNumber = oParameterSet.PSGroupNumber
            _oParameterSetDefinition = oParameterSetDefinition
        End Sub

        ''' <summary>Used for unit tests</summary>
        Public Sub New(ByVal iGroupCount As Integer, ByVal oHWInfo As Communication.Base.DataTypes.HardwareInfo, ByVal iHandsetNumber As Integer, ByVal iUserstick As Integer, ByVal iParamSetGroupNumber As Integer, ByVal iPointerToParameterSetDefinition As Integer)
            ' Builds its own definition with the given group count and pre-set start address, so
            ' the row can be serialized without a full container.
            oHardwareInfo = oHWInfo
            _oParameterSetDefinition = New clsBasicSParamSetDefinition(iGroupCount)
            _oParameterSetDefinition.StartAddress = iPointerToParameterSetDefinition
            _intHandsetNumber = iHandsetNumber
            _intUserStick = iUserstick
            _intParamSetGroupNumber = iParamSetGroupNumber
        End Sub

        ''' <summary>
        ''' Handset, user stick and group number stay at their zero defaults.
        ''' </summary>
        Public Sub New(ByVal oHWInfo As Communication.Base.DataTypes.HardwareInfo, ByVal oParameterSetDefinition As clsBasicSParamSetDefinition)
            oHardwareInfo = oHWInfo
            _oParameterSetDefinition = oParameterSetDefinition
        End Sub

        Public Property HandsetNumber() As Integer
            Get
                Return _intHandsetNumber
            End Get
            Set(ByVal value As Integer)
                _intHandsetNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the shared definition's StartAddress. Setting it here also moves the
        ''' address the container sees for that definition.
        ''' </summary>
        Public Property PointerToParamSetDefinition() As Integer
            Get
                Return _oParameterSetDefinition.StartAddress
            End Get
            Set(ByVal value As Integer)
                _oParameterSetDefinition.StartAddress = value
            End Set
        End Property

        ''' <summary>User sticks enabled bitcode</summary>
        Public Property UserStick() As Integer
            Get
                Return _intUserStick
            End Get
            Set(ByVal value As Integer)
                _intUserStick = value
            End Set
        End Property

        Public Property ParameterSetGroupNumber() As Integer
            Get
                Return _intParamSetGroupNumber
            End Get
            Set(ByVal value As Integer)
                _intParamSetGroupNumber = value
            End Set
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                ' Re-serializes the row on each call, so the length reflects the current alignment
                ' setting: 5 or 6 bytes.
                Return getMftRowElementAsByteArray.Length
            End Get
        End Property

        Public Property ParameterSetDefinition() As clsBasicSParamSetDefinition
            Get
                Return _oParameterSetDefinition
            End Get
            Set(ByVal value As clsBasicSParamSetDefinition)
                _oParameterSetDefinition = value
            End Set
        End Property

        Public Function getMftRowElementAsByteArray() As Byte()
            Dim lstBitArrayLayout As List(Of BitArray)

            lstBitArrayLayout = New List(Of BitArray)

            lstBitArrayLayout.Add(clsEpromImageHelper.insertIntValueIntoBitArray(_intHandsetNumber, New BitArray(I_HANDSET)))
            lstBitArrayLayout.Add(clsEpromImageHelper.insertIntValueIntoBitArray(_intUserStick, New BitArray(I_USERSTICK)))
            lstBitArrayLayout.Add(clsEpromImageHelper.insertIntValueIntoBitArray(_intParamSetGroupNumber, New BitArray(I_PSGN)))

            ' When alignment is on, a byte-wide field of the hardware padding value sits before
            ' the pointer. It shifts the 16-bit pointer onto an even byte offset within the row.
            If oHardwareInfo.UseAlignment Then
                lstBitArrayLayout.Add(clsEpromImageHelper.insertByteIntoBitArray(oHardwareInfo.PaddingByte, New BitArray(I_PSGN)))
            End If


            ' The pointer is the definition's current start address. It is zero unless setPointer
            ' or the test constructor assigned it.
            lstBitArrayLayout.Add(clsEpromImageHelper.insertIntValueIntoBitArray(_oParameterSetDefinition.StartAddress, New BitArray(I_POINTER_TO_PARAMETERSET_DEFINITION)))

            ' The field BitArrays are joined in order and converted to the row's byte image.
            Return clsConvert.convertBitArrayToByteArray(clsConvert.convertListOfBitarraysToBitarray(lstBitArrayLayout))
        End Function

    End Class

End Namespace
