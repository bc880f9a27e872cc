' Builds and filters fault-log entries for several firmware families. The shared factories create
' either a placeholder entry carrying a "No faults logged!" message or a diagnostic entry. For the
' diagnostic entry, the fault number is read from a fixed offset of the record, chosen by family
' and diagnostic version, and RawData is assigned afterwards. parseFaultEntriesData stamps fault
' counters onto entries and keeps those the current user may see. clsFaultEntryDataElement maps
' its raw fault number onto the enum of its family and builds its display name from that value.
Option Explicit On
Option Strict On

Imports GarroVik.ObjectData
Imports GarroVik.Communication
Imports GarroVik.Communication.CBCommunicationDataElement
Imports GarroVik.Tools.Utilities


Namespace CBCommunicationDataElement

    ''' <summary>
    ''' Holds only shared factory and filter functions and adds no instance members to its base.
    ''' </summary>
    Public MustInherit Class clsFaultEntryAbstract
        Inherits Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase

        ''' <summary>
        ''' Returns a new list holding the same element objects, so the counter stamping is also
        ''' visible through the input list.
        ''' </summary>
        Public Shared Function parseFaultEntriesData(lstFaultEntries As List(Of IDataElement), bIgnoreSecurity As Boolean, bIsLDMemberLoggedOn As Boolean, iFaultsSinceClear As Integer, uiOperationTime As UInt32) As List(Of IDataElement)
            Dim lstParsedFaultEntries As New List(Of IDataElement)

            For Each iFaultObj In lstFaultEntries
                ' Counters are written only when a positive count is passed; with 0, elements keep
                ' whatever values they had.
                If iFaultsSinceClear > 0 AndAlso TypeOf iFaultObj Is IFaultElement Then
                    CType(iFaultObj, IFaultElement).LoggedFaultsSinceClear = iFaultsSinceClear
                    CType(iFaultObj, IFaultElement).OperationTime = uiOperationTime

                End If
                ' Keeps an entry when security is ignored, the member is logged on, or the entry
                ' is customer-visible, and only if RawData is set; a placeholder from
                ' createNoFaultDiagElement is dropped unless RawData was assigned to it.
                If (bIgnoreSecurity Or bIsLDMemberLoggedOn Or (Not bIsLDMemberLoggedOn And iFaultObj.IsVisibleByCustomer)) AndAlso iFaultObj.RawData IsNot Nothing Then
                    lstParsedFaultEntries.Add(iFaultObj)
                End If
            Next

            Return lstParsedFaultEntries
        End Function

        Public Shared Function createNoFaultDiagElement(oFWPlatform As Communication.enFirmwareFamily) As IFaultElement
            ' The placeholder has entry and fault number -1, diag version 0.0.0, length 0 and no
            ' delegates; the message is its format pattern, which has no tokens, so it becomes
            ' FormattedValue unchanged once RawData is assigned.
            Return New clsFaultEntryDataElement(oFWPlatform, -1, -1, New Version(0, 0, 0), 0, "", True, Nothing, Nothing, "No faults logged!")
        End Function

        Public Shared Function createNoFaultDiagElement(oFWPlatform As Communication.enFirmwareFamily, sDeviceID As String) As IFaultElement
            ' Appends the device text on a new line; an empty ID gives the plain placeholder.
            If sDeviceID <> String.Empty Then
                Return New clsFaultEntryDataElement(oFWPlatform, -1, -1, New Version(0, 0, 0), 0, "", True, Nothing, Nothing, "No faults logged!" & vbCrLf & "(Device: " & sDeviceID & ")")
            Else
                Return createNoFaultDiagElement(oFWPlatform)
            End If

        End Function

        Public Shared Function createFaultDiagElement(oFWPlatform As Communication.enFirmwareFamily,
                                                      oDiagVersion As Version,
                                                      btar() As Byte,
                                                      iFaultEntryNumber As Integer,
                                                      iFaultEntryLength As Integer,
                                                      oFaultEntryData As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase,
                                                      Optional bIncludeRawString As Boolean = False) As IFaultElement
            ' Same as the overload below, with an empty device identifier.
            Return createFaultDiagElement(
                oFWPlatform,
                "",
                oDiagVersion,
                btar,
                iFaultEntryNumber,
                iFaultEntryLength,
                oFaultEntryData,
                bIncludeRawString)
        End Function

        Public Shared Function createFaultDiagElement(oFWPlatform As Communication.enFirmwareFamily,
                                                      sDeviceIdentifier As String,
                                                      oDiagVersion As Version,
                                                      btar() As Byte,
                                                      iFaultEntryNumber As Integer,
                                                      iFaultEntryLength As Integer,
                                                      oFaultEntryData As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase,
                                                      Optional bIncludeRawString As Boolean = False) As IFaultElement
            ' Stays -1 for Nothing or empty data and for any family not listed.
            Dim iFaultNumber As Integer = -1
            If btar IsNot Nothing AndAlso btar.Length > 0 Then
                Select Case oFWPlatform
                    ' BasicS reads with width 2 from offset 0 for diag version 1 and up, and width
                    ' 1 for version 0; LOGICdrive reads width 1 at offset 0, and LOGICdrive 2.0
                    ' width 1 at offset 4.
                    Case enFirmwareFamily.BasicSFamily
                        If oDiagVersion.Major > 0 Then
                            iFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 2, False)
                        Else
                            iFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 1, False)
                        End If

                    Case enFirmwareFamily.LOGICdriveFamily
                        iFaultNumber = clsConvert.convertByteArray2Int32(btar, 0, 1, False)

                    Case enFirmwareFamily.LOGICdrive2_0Family
                        iFaultNumber = clsConvert.convertByteArray2Int32(btar, 4, 1, False)

                End Select
            End If
            Dim oFaultElement = New clsFaultEntryDiagElement(
                oFWPlatform,
                sDeviceIdentifier,
                oDiagVersion,
                iFaultEntryNumber,
                iFaultNumber,
                iFaultEntryLength,
                btar,
                oFaultEntryData,
                bIncludeRawString)

            ' Assigned after construction even though btar was also passed in; for elements using
            ' the clsControlboxDataElement setter, this assignment is what fills FormattedValue.
            CType(oFaultElement, IDataElement).RawData = btar

            Return oFaultElement
        End Function

    End Class

    ''' <summary>
    ''' Its fault number is resolved once, in the constructor, to a value of its firmware family's
    ''' enum; Name and FaultNum read that value.
    ''' </summary>
    Public Class clsFaultEntryDataElement
        Inherits clsControlboxDataElement
        Implements IFaultElement

#Region " Member Attributes"
        Private _iFaultEntryNum As Integer
        Private _iFaultNumber As Integer ''which must be => UInt32
        ''' <summary>
        ''' Every branch of the constructor's Select overwrites this default.
        ''' </summary>
        Private _oFaultNumber As [Enum] = Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber.NONE ''which must be => UInt32
        Private _sFaultEntryDisplayed As String = ""

        Private _oFWPlatform As Communication.enFirmwareFamily = CType(0, enFirmwareFamily)
        Private _oDiagVersion As Version = New Version(0, 0, 0)
#End Region

#Region " Constructor"
        Public Sub New(oFWPlatform As Communication.enFirmwareFamily,
                       iFaultEntryNum As Integer,
                       iFaultNumber As Integer,
                       oDiagVersion As Version,
                       iEntryLength As Integer,
                       sFaultEntryDisplayed As String,
                       isReadOnly As Boolean,
                       dSingleValueReplacementDelegate As Func(Of Long, String),
                       dFullReplacementDelegate As Func(Of Byte(), String),
                       sFormatPattern As String,
                       Optional sComparePattern As String = "",
                       Optional sCompareResultText As String = "",
                       Optional bVisibleByCustomer As Boolean = True)

            ' Platform, fault number and diag version must be stored before the Select below,
            ' since isFaultDefined and the BasicS branch read these fields.
            _oFWPlatform = oFWPlatform
            _iFaultEntryNum = iFaultEntryNum
            _iFaultNumber = iFaultNumber
            iLength = iEntryLength
            _oDiagVersion = oDiagVersion
            _sFaultEntryDisplayed = sFaultEntryDisplayed

            ' Defined numbers are cast to the family enum and others become that enum's
            ' NOT_DEFINED member; BasicS uses the diag enum for version 1 and up.
            Select Case FWPlatform
                Case enFirmwareFamily.LOGICdrive2_0Family
                    If isFaultDefined() Then
                        _oFaultNumber = CType(iFaultNumber, enFaultNumberDiagLOGICDrive2_0)
                    Else
                        _oFaultNumber = enFaultNumberDiagLOGICDrive2_0.NOT_DEFINED
                    End If

                Case enFirmwareFamily.LOGICdriveFamily
                    If isFaultDefined() Then
                        _oFaultNumber = CType(iFaultNumber, Global.GarroVik.Communication.CAN.DataTypes.Fault.EFaultNumberDiagLOGICDrive)
                    Else
                        _oFaultNumber = Global.GarroVik.Communication.CAN.DataTypes.Fault.EFaultNumberDiagLOGICDrive.NOT_DEFINED
                    End If

                Case enFirmwareFamily.BasicSFamily
                    If _oDiagVersion.Major > 0 Then
                        If isFaultDefined() Then
                            _oFaultNumber = CType(iFaultNumber, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag)
                        Else
                            _oFaultNumber = Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag.NOT_DEFINED
                        End If
                    Else
                        If isFaultDefined() Then
                            _oFaultNumber = CType(iFaultNumber, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber)
                        Else
                            _oFaultNumber = Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber.NOT_DEFINED
                        End If
                    End If
                ' Any other family uses Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag -1.
                Case Else
                    _oFaultNumber = Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag.NOT_DEFINED
            End Select

            bReadOnly = isReadOnly
            dValueReplaceDelegate = dSingleValueReplacementDelegate
            dFullReplaceDelegate = dFullReplacementDelegate
            Dim sLocalizedFormatPattern As String = sFormatPattern
            ' Patterns use "," for decimals and ";" for lists and are converted to the current
            ' culture, e.g. under en-US [[*0,1]] becomes [[*0.1]]. The compare texts get the same
            ' conversion, so they still match text built from the converted pattern.
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)

            Me.sPattern = sLocalizedFormatPattern

            sLocalizedFormatPattern = sComparePattern
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            _sComparePattern = sLocalizedFormatPattern

            sLocalizedFormatPattern = sCompareResultText
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            sLocalizedFormatPattern = sLocalizedFormatPattern.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            _sCompareResultText = sLocalizedFormatPattern

            _bVisibleByCustomer = bVisibleByCustomer
        End Sub

#End Region

#Region " Properties"

        Public ReadOnly Property FaultEntryNum As Integer Implements IFaultElement.FaultEntryNum
            Get
                Return _iFaultEntryNum
            End Get
        End Property

        Public ReadOnly Property FaultNumber As [Enum] Implements IFaultElement.FaultNumber
            Get
                Return _oFaultNumber
            End Get
        End Property

        ''' <summary>
        ''' Both version branches give the same result: the mapped enum as an integer when the raw
        ''' number is defined for the family, else -1.
        ''' </summary>
        Public ReadOnly Property FaultNum As Integer Implements IFaultElement.FaultNum
            Get
                If _oDiagVersion.Major > 0 Then
                    If isFaultDefined() Then
                        Return Convert.ToInt32(_oFaultNumber)
                    Else
                        Return -1
                    End If
                Else
                    If isFaultDefined() Then
                        Return Convert.ToInt32(_oFaultNumber)
                    Else
                        Return -1
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property VisibleFault As String Implements IFaultElement.VisibleFault
            Get
                Return _sFaultEntryDisplayed
            End Get
        End Property

        ''' <summary>
        ''' Set by parseFaultEntriesData, only when its count is positive.
        ''' </summary>
        Public Property LoggedFaultsSinceClear() As Integer Implements IFaultElement.LoggedFaultsSinceClear

        Public Property OperationTime() As UInt32 Implements IFaultElement.OperationTime

        ''' <summary>
        ''' E.g. entry 3 with defined fault 26 gives "Fault Nr.: 3", two carriage returns, then the
        ''' enum name and "(Fault No.: 26 / 1Ah)"; negative numbers omit the hex part.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                Dim sPropName As String
                sPropName = "Fault Nr.: " & _iFaultEntryNum

                If isFaultDefined() Then
                    If _iFaultNumber >= 0 Then
                        sPropName = sPropName & vbCr & vbCr & _oFaultNumber.ToString & " (Fault No.: " & _iFaultNumber.ToString & " / " & Hex(_iFaultNumber).ToString & "h)"
                    Else
                        sPropName = sPropName & vbCr & vbCr & _oFaultNumber.ToString & " (No.: " & _iFaultNumber.ToString & ")"
                    End If
                Else
                    ' Undefined numbers are named by Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber -1 whatever the family.
                    If _iFaultNumber >= 0 Then
                        sPropName = sPropName & vbCr & vbCr & Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber.NOT_DEFINED.ToString & " (Fault No.: " & _iFaultNumber.ToString & " / " & Hex(_iFaultNumber).ToString & "h)"
                    Else
                        sPropName = sPropName & vbCr & vbCr & Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber.NOT_DEFINED.ToString & " (Fault No.: " & _iFaultNumber.ToString & ")"
                    End If
                End If

                Return sPropName
            End Get
        End Property

        Public ReadOnly Property FWPlatform() As enFirmwareFamily Implements IFaultElement.FWPlatform
            Get
                Return _oFWPlatform
            End Get
        End Property

        ''' <summary>
        ''' Changing the version later does not remap FaultNumber, but for BasicS it changes what
        ''' isFaultDefined, FaultNum and Name report.
        ''' </summary>
        Public Property DiagVersion() As Version Implements IFaultElement.DiagVersion
            Get
                Return _oDiagVersion
            End Get
            Set(value As Version)
                _oDiagVersion = value
            End Set
        End Property

        ''' <summary>
        ''' BasicS maps by version and LOGICdrive to its CAN enum; every other family, LOGICdrive
        ''' 2.0 included, maps to EFaultNumberDiag.
        ''' </summary>
        Private ReadOnly Property EnumType() As Type
            Get
                Select Case FWPlatform
                    Case enFirmwareFamily.BasicSFamily
                        If _oDiagVersion.Major > 0 Then
                            Return GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag)
                        Else
                            Return GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber)
                        End If
                    Case enFirmwareFamily.LOGICdriveFamily
                        Return GetType(Global.GarroVik.Communication.CAN.DataTypes.Fault.EFaultNumberDiagLOGICDrive)
                    Case Else
                        Return GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Checks the raw integer against the same enum the constructor chose for this family and
        ''' version.
        ''' </summary>
        Private Function isFaultDefined() As Boolean
            'Check if the fault number is defined in the enum type of the firmware family
            '----------------------------------------------------------------------------
            Select Case FWPlatform
                Case enFirmwareFamily.LOGICdrive2_0Family
                    Return [Enum].IsDefined(GetType(enFaultNumberDiagLOGICDrive2_0), _iFaultNumber)
                Case enFirmwareFamily.LOGICdriveFamily
                    Return [Enum].IsDefined(GetType(Global.GarroVik.Communication.CAN.DataTypes.Fault.EFaultNumberDiagLOGICDrive), _iFaultNumber)
                Case enFirmwareFamily.BasicSFamily
                    If _oDiagVersion.Major > 0 Then
                        Return [Enum].IsDefined(GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), _iFaultNumber)
                    Else
                        Return [Enum].IsDefined(GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber), _iFaultNumber)
                    End If
                Case Else
                    Return [Enum].IsDefined(GetType(Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), _iFaultNumber)
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Shallow copy as in the base; the Version object and delegates are shared with the copy.
        ''' </summary>
        Public Overrides Function Clone() As Object

            Return MemberwiseClone()

        End Function

    End Class

End Namespace
