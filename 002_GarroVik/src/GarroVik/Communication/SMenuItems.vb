' Exposes ten flags, S0 to S9, read from a byte array. S0 to S7 are bits 0 to 7 of the first byte,
' and S8 and S9 are bits 0 and 1 of the second byte.
Namespace GarroVik.Communication
Public Structure SMenuItems
    ''' <summary>
    ''' When the input has two or more bytes this is the caller's own array, so later changes to it
    ''' show through the properties.
    ''' </summary>
    Private aDataArray As Byte()
    Public ReadOnly Property S0 As Boolean
        Get
            Return (aDataArray(0) And 1) <> 0
        End Get
    End Property
    Public ReadOnly Property S1 As Boolean
        Get
            Return (aDataArray(0) And 2) <> 0
        End Get
    End Property
    Public ReadOnly Property S2 As Boolean
        Get
            Return (aDataArray(0) And 4) <> 0
        End Get
    End Property
    Public ReadOnly Property S3 As Boolean
        Get
            Return (aDataArray(0) And 8) <> 0
        End Get
    End Property
    Public ReadOnly Property S4 As Boolean
        Get
            Return (aDataArray(0) And 16) <> 0
        End Get
    End Property
    Public ReadOnly Property S5 As Boolean
        Get
            Return (aDataArray(0) And 32) <> 0
        End Get
    End Property
    Public ReadOnly Property S6 As Boolean
        Get
            Return (aDataArray(0) And 64) <> 0
        End Get
    End Property
    Public ReadOnly Property S7 As Boolean
        Get
            Return (aDataArray(0) And 128) <> 0
        End Get
    End Property
    Public ReadOnly Property S8 As Boolean
        Get
            Return (aDataArray(1) And 1) <> 0
        End Get
    End Property
    Public ReadOnly Property S9 As Boolean
        Get
            Return (aDataArray(1) And 2) <> 0
        End Get
    End Property
    Public Sub New(ByVal aDataArrays() As Byte)
        aDataArray = aDataArrays
        ' Shorter input is copied into a new two-byte array with the missing bytes set to zero, so
        ' S8 and S9 read False; for example, {&H81} gives S0 and S7 True. A Nothing array throws
        ' here on Length.
        If aDataArray.Length < 2 Then ReDim Preserve aDataArray(1)
    End Sub
    Public Overrides Function ToString() As String
        ' The ten flags are split over two lines of five.
        Return String.Format("S0:{0},S1:{1},S2:{2},S3:{3},S4:{4}" & vbNewLine & "S5:{5},S6:{6},S7:{7},S8:{8},S9:{9}", S0, S1, S2, S3, S4, S5, S6, S7, S8, S9)
    End Function
End Structure
End Namespace
