' Presents one controlbox fault entry as a single element by splitting its raw bytes into a base
' element and an optional detail element. Each part is decoded with a length and pattern looked up
' in the clsFaultEntryAbstract catalog. The constructors store every value first and then call
' createFaultEntryDataElements, which reads all of those fields. Name and FormattedValue are built
' from the two parts. Setting RawData on this wrapper also derives SortingField from the catalog's
' system-time pattern.
Imports Garrovik.ObjectData
Imports Garrovik.Communication

Imports Garrovik.Communication.CBCommunicationDataElement


Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Class to present a Controlbox FaultEntry as one element
    ''' </summary>
    Public Class clsControlboxFaultEntryDiagElement
        Inherits clsControlboxDataElement
        Implements IFaultElement

        ''' <summary>
        ''' Set by every branch of createFaultEntryDataElements, so it is only Nothing if the
        ''' property setter clears it. The detail element stays Nothing for diag version 0.0.0 and
        ''' when there is no catalog.
        ''' </summary>
        Private oFaultEntryBaseElement As IDataElement
        Private oFaultEntryDetailElement As IDataElement

        Private _oFWPlatform As enFirmwarePlatform = enFirmwarePlatform.Unknown
        Private _oDiagVersion As System.Version
        Private _intFaultEntryNum As Integer
        Private _intFaultEntryFaultNumber As Integer
        Private _intFaultEntryLength As Integer
        Private _btar() As Byte
        ''' <summary>
        ''' Stays Nothing when the constructor gets Nothing. In that case
        ''' createFaultEntryDataElements takes its raw-dump branch, and the catalog call in
        ''' parseSystemTime fails inside its Try.
        ''' </summary>
        Private _oControlboxFaultEntryData As clsFaultEntryAbstract
        Private _sDeviceIdentifier As String = ""

        ''' <summary>
        ''' The device identifier is assigned after the delegated constructor has built the
        ''' elements. This works because Name reads it each time it is called rather than at build
        ''' time.
        ''' </summary>
        Public Sub New(ByVal oFWPlatform As enFirmwarePlatform, _
                       ByVal sDeviceIdentifier As String, _
                       ByVal oDiagVersion As Version, _
                       ByVal intFaultEntryNum As Integer, _
                       ByVal intFaultEntryFaultNumber As Integer, _
                       ByVal intFaultEntryLength As Integer, _
                       ByVal btar() As Byte, _
                       ByVal oControlboxFaultEntryData As clsFaultEntryAbstract)
            Me.New(oFWPlatform, _
                   oDiagVersion, _
                   intFaultEntryNum, _
                   intFaultEntryFaultNumber, _
                   intFaultEntryLength, _
                   btar, _
                   oControlboxFaultEntryData)
            _sDeviceIdentifier = sDeviceIdentifier
        End Sub

        Public Sub New(ByVal oFWPlatform As enFirmwarePlatform, _
                       ByVal oDiagVersion As Version, _
                       ByVal intFaultEntryNum As Integer, _
                       ByVal intFaultEntryFaultNumber As Integer, _
                       ByVal intFaultEntryLength As Integer, _
                       ByVal btar() As Byte, _
                       ByVal oControlboxFaultEntryData As clsFaultEntryAbstract)
            ' Diag version 0.0.0 forces the platform to BasicSFamily whatever was passed in. A
            ' Nothing version throws a NullReferenceException here.
            If oDiagVersion.CompareTo(New System.Version(0, 0, 0)) = 0 Then
                oFWPlatform = enFirmwarePlatform.BasicSFamily
            End If

            Me._oFWPlatform = oFWPlatform
            Me._oDiagVersion = oDiagVersion
            Me._intFaultEntryNum = intFaultEntryNum
            Me._intFaultEntryFaultNumber = intFaultEntryFaultNumber
            Me._intFaultEntryLength = intFaultEntryLength
            ' Only the array reference is stored. The base and detail slices are copied from it
            ' later.
            Me._btar = btar
            If Not oControlboxFaultEntryData Is Nothing Then
                Me._oControlboxFaultEntryData = oControlboxFaultEntryData
            End If

            ' Must stay the last step because it reads every field assigned above.
            Me.createFaultEntryDataElements()
        End Sub

        Private Sub createFaultEntryDataElements()
            If Not _oControlboxFaultEntryData Is Nothing Then
                Dim sFaultEntryPattern As String = ""
                Dim intFaultEntryLength As Integer = 0
                ' For version 0.0.0 there is one element, decoded with FormatPattern and its
                ' catalog length, and no detail element.
                If _oDiagVersion.CompareTo(New System.Version(0, 0, 0)) = 0 Then
                    intFaultEntryLength = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementLength(clsFaultEntryAbstract.enFaultEntryElementType.FormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength)
                    sFaultEntryPattern = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementPattern(clsFaultEntryAbstract.enFaultEntryElementType.FormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength)

                    oFaultEntryBaseElement = New clsControlboxFaultEntryDataElement(Me._oFWPlatform, Me._intFaultEntryNum, Me._intFaultEntryFaultNumber, Me._oDiagVersion, intFaultEntryLength, True, Nothing, sFaultEntryPattern, "", "", True)
                    ' A positive length copies the first bytes of the entry; for example, length
                    ' 12 on a 20-byte array takes bytes 0 to 11. Array.Copy throws if the array is
                    ' shorter, and that is not caught here. A length of zero or less hands the
                    ' whole array to the base element.
                    If intFaultEntryLength > 0 Then
                        Dim barData(intFaultEntryLength - 1) As Byte
                        System.Array.Copy(Me._btar, 0, barData, 0, intFaultEntryLength)
                        oFaultEntryBaseElement.RawData = barData
                    Else
                        oFaultEntryBaseElement.RawData = Me._btar
                    End If

                    oFaultEntryDetailElement = Nothing
                Else
                    ' bInner is passed to the pattern lookups below. While it is False, both
                    ' elements print their raw bytes prefixed with their own format pattern.
                    Dim bInner As Boolean = False
                    intFaultEntryLength = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementLength(clsFaultEntryAbstract.enFaultEntryElementType.BaseFormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength)
                    sFaultEntryPattern = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementPattern(clsFaultEntryAbstract.enFaultEntryElementType.BaseFormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength, bInner)

                    oFaultEntryBaseElement = New clsControlboxFaultEntryDataElement(Me._oFWPlatform, Me._intFaultEntryNum, Me._intFaultEntryFaultNumber, Me._oDiagVersion, intFaultEntryLength, True, Nothing, sFaultEntryPattern, "", "", True)
                    If intFaultEntryLength > 0 Then
                        Dim barData(intFaultEntryLength - 1) As Byte
                        System.Array.Copy(Me._btar, 0, barData, 0, intFaultEntryLength)

                        If Not bInner Then
                            oFaultEntryBaseElement.PrintRawData = True
                            oFaultEntryBaseElement.RawDataPrefix = Me.oFaultEntryBaseElement.FormatPattern
                        End If

                        oFaultEntryBaseElement.RawData = barData
                    Else
                        oFaultEntryBaseElement.RawData = Me._btar
                    End If

                    ' The detail length and pattern come from separate catalog calls using
                    ' DetailFormatPattern.
                    intFaultEntryLength = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementLength(clsFaultEntryAbstract.enFaultEntryElementType.DetailFormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength)

                    sFaultEntryPattern = _oControlboxFaultEntryData.getControlboxFaultEntryDataElementPattern(clsFaultEntryAbstract.enFaultEntryElementType.DetailFormatPattern, Me._oDiagVersion, Me._intFaultEntryFaultNumber, Me._intFaultEntryLength, bInner)

                    oFaultEntryDetailElement = New clsControlboxFaultEntryDataElement(Me._oFWPlatform, Me._intFaultEntryNum, Me._intFaultEntryFaultNumber, Me._oDiagVersion, intFaultEntryLength, True, Nothing, sFaultEntryPattern, "", "", True)
                    If intFaultEntryLength > 0 Then
                        Dim barData(intFaultEntryLength - 1) As Byte
                        Try
                            ' The detail bytes start right after the base slice: a 12-byte base
                            ' and an 8-byte detail take bytes 12 to 19. If the base took the whole
                            ' array, or the array is too short, the copy throws and the detail
                            ' gets an empty array instead.
                            System.Array.Copy(Me._btar, oFaultEntryBaseElement.RawData.Length, barData, 0, intFaultEntryLength)
                        Catch ex As Exception
                            ReDim barData(-1)
                        End Try

                        If Not bInner Then
                            oFaultEntryDetailElement.PrintRawData = True
                            oFaultEntryDetailElement.RawDataPrefix = Me.oFaultEntryDetailElement.FormatPattern
                        End If

                        oFaultEntryDetailElement.RawData = barData
                    Else
                        ' When the detail length is 0 or less, the detail element gets no bytes.
                        oFaultEntryDetailElement.RawData = New Byte() {}
                    End If
                End If
            Else
                ' With no catalog, the element uses version 0.0.0, length 0 and an empty pattern,
                ' and shows the whole array as raw data.
                oFaultEntryBaseElement = New clsControlboxFaultEntryDataElement(Me._oFWPlatform, Me._intFaultEntryNum, Me._intFaultEntryFaultNumber, New System.Version(0, 0, 0), 0, True, Nothing, "", "", "", True)
                oFaultEntryBaseElement.PrintRawData = True
                oFaultEntryBaseElement.RawData = Me._btar
                oFaultEntryDetailElement = Nothing
            End If
        End Sub

        Public ReadOnly Property FaultEntryNum As Integer Implements IFaultElement.FaultEntryNum
            Get
                Return Me._intFaultEntryNum
            End Get
        End Property

        Public ReadOnly Property FaultEntryFaultNumber As enFaultEntryFaultNumber
            Get
                ' An integer that is not defined in enFaultEntryFaultNumber is still returned,
                ' carried as its number.
                Return CType(Me._intFaultEntryFaultNumber, enFaultEntryFaultNumber)
            End Get
        End Property

        Public ReadOnly Property DeviceIdentifier As String
            Get
                Return Me._sDeviceIdentifier
            End Get
        End Property

        Public ReadOnly Property FaultEntryFaultNum As Integer Implements IFaultElement.FaultEntryFaultNum
            Get
                Return Me._intFaultEntryFaultNumber
            End Get
        End Property

        ''' <summary>
        ''' Reports the length given to the constructor, not the sum of the slices. Setting it does
        ''' not rebuild the elements.
        ''' </summary>
        Public Overrides Property Length As Integer
            Get
                Return Me._intFaultEntryLength
            End Get
            Set(ByVal value As Integer)
                Me._intFaultEntryLength = value
            End Set
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If Not oFaultEntryBaseElement Is Nothing Then
                    ' Appends a second line with the device only when an identifier was given. For
                    ' example, base "E5" and device "X1" give "E5", a newline, then "[Device:
                    ' X1]".
                    Return oFaultEntryBaseElement.Name & CType(IIf(DeviceIdentifier <> "", vbNewLine & "[Device: " & DeviceIdentifier & "]", ""), String)
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Base text, then a line holding "---", then the detail text; for example "A" and "B"
        ''' become "A", "---", "B" on three lines. Without a detail element only the base text is
        ''' returned.
        ''' </summary>
        Public Overrides ReadOnly Property FormattedValue As String
            Get
                Dim sResult As String = ""

                If Not Me.FaultEntryBaseElement Is Nothing Then
                    sResult &= Me.FaultEntryBaseElement.FormattedValue
                End If

                If Not Me.FaultEntryDetailElement Is Nothing Then
                    sResult &= vbCrLf & "---" & vbCrLf & Me.FaultEntryDetailElement.FormattedValue
                End If

                Return sResult
            End Get
        End Property

        Public ReadOnly Property FWPlatform As Garrovik.ObjectData.enFirmwarePlatform Implements IFaultElement.FWPlatform
            Get
                Return Me._oFWPlatform
            End Get
        End Property

        ''' <summary>
        ''' Changing the version does not rebuild the elements. It only affects the system-time
        ''' pattern used the next time RawData is set.
        ''' </summary>
        Public Property DiagVersion As System.Version Implements IFaultElement.DiagVersion
            Get
                Return _oDiagVersion
            End Get
            Set(ByVal value As System.Version)
                _oDiagVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing either element changes what Name and FormattedValue return from then on.
        ''' </summary>
        Public Property FaultEntryBaseElement As IDataElement
            Get
                Return oFaultEntryBaseElement
            End Get
            Set(ByVal value As IDataElement)
                oFaultEntryBaseElement = value
            End Set
        End Property

        Public Property FaultEntryDetailElement As IDataElement
            Get
                Return oFaultEntryDetailElement
            End Get
            Set(ByVal value As IDataElement)
                oFaultEntryDetailElement = value
            End Set
        End Property

        Public Overrides Property RawData As Byte()
            Get
                Return MyBase.RawData
            End Get
            Set(ByVal value() As Byte)
                ' Stores the bytes on this wrapper, not on the base or detail element, and then
                ' refreshes SortingField from them.
                MyBase.RawData = value
                Me.parseSystemTime()
            End Set
        End Property

        Private Sub parseSystemTime()
            Try
                ' Parses all of this wrapper's raw bytes with the catalog's system-time pattern
                ' for the current diag version. Any exception, including a missing catalog, is
                ' swallowed and leaves SortingField as it was.
                SortingField = Me.parseData(MyBase.RawData, _
                                    _oControlboxFaultEntryData.getControlboxFaultEntryDataElementSystemTimePattern(Me._oDiagVersion), _
                                    "", "", "", False, False, False, Nothing, Nothing)
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Namespace
