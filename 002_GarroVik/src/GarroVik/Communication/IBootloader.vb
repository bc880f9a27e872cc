' Defines the contract for a bootloader device on top of IDevice: connecting, reading version
' details, setting timeouts, downloading data and setting addresses over a port. Nested enums name
' endianness, CPU makers and MCU models. StructBootloaderInfo gathers what the GetVersion
' overloads return and can render it as tab-aligned text. SFlashDataRange keeps an inclusive
' address range whose size is recomputed whenever either bound changes. The Shadows members hide
' IDevice's same-named members for callers that hold an IBootloader reference.
Imports System.ComponentModel
Imports LOGIClink

Namespace GarroVik.Communication
    Public Interface IBootloader
        Inherits IDevice

        Property PercentageUpdate As Action(Of Integer)

        Function SetTimeout(ByVal intTimeout As Integer) As Boolean

        Function RestoreTimeout() As Boolean

        ReadOnly Property Port As IPortWrapper

        Property MaxDataSize() As Integer

        ''' <summary>
        ''' UNKNOWN is set to -1 so that 0 and 1 stay free for the two real byte orders.
        ''' </summary>
        Enum enEndian
            UNKNOWN = -1
            BigEndian = 0
            LittleEndian = 1
        End Enum

        <EditorBrowsable(EditorBrowsableState.Always)>
        Enum enCPUManufacturer
            Renesas
        End Enum

        <EditorBrowsable(EditorBrowsableState.Always)>
        Enum enMCUModel
            ''' <summary>
            ''' Each family takes a contiguous block of values that starts at its first member, and
            ''' several first members carry LOW_VAL in their names, so a family can be tested as a
            ''' range, e.g. &amp;H350 through &amp;H353 for the Renesas2125 group.
            ''' </summary>
            UNKNOWN = &H0

            'Renesas MCUs
            'Renesas2125
            RENESAS2125_LOW_VAL_OR_RENESAS21254 = &H350
            RENESAS21256 = &H351
            RENESAS21257 = &H352
            RENESAS21258 = &H353
            'Renesas212B
            RENESAS212B_LOW_VAL_OR_RENESAS212B7 = &H3B0
            RENESAS212B8 = &H3B1
            RENESAS212BA = &H3B2
            RENESAS212BC = &H3B3
            'Renesas212D
            RENESAS212D_LOW_VAL_OR_RENESAS212D7 = &H3D0
            RENESAS212D8 = &H3D1
            RENESAS212DA = &H3D2
            RENESAS212DC = &H3D3
            'Renesas213
            RENESAS21331C = &H500
            RENESAS21332C = &H501
            RENESAS21334C = &H502
            RENESAS21335C = &H503
            RENESAS21336C = &H504
            'Renesas2L35
            RENESAS2L357M = &H506
            RENESAS2L358M = &H507
            RENESAS2L35AM = &H508
            RENESAS2L35CM = &H509
            'Renesas100l
            RENESAS100LH = &H520
            RENESAS100LJ = &H521
            RENESAS100LK = &H522
            RENESAS100LL = &H523
            RENESAS100LE = &H524
            'Renesas104m
            RENESAS104MH = &H530
            RENESAS104MJ = &H531
            RENESAS104MK = &H532
            RENESAS104ML = &H533
            RENESAS104ME = &H534

            'STM32F100
            STM32F100_LOW_VAL_OR_STM32F100RB = &H600
            STM32F100VC = &H601
            STM32F101VC = &H602
            STM32F103VC = &H603

            'Microchip
            'PIC18F45K22 and PIC18F46K22 use same MCU ID so limit supported range to K22_LOW_VAL_OR_PIC18F44K22...K22
            PIC18LFK22_LOW_VAL_OR_PIC18F44K22 = &H700
            PIC18F45K22 = &H701
            PIC18F46K22 = &H702

            'Fujitsu
            MB9BF166NPMC = &H800
            MB9BF167NPMC = &H801
            MB9BF168NPMC = &H802
            S6E2H14F0A = &H810
            S6E2H16F0A = &H811

            MB9BF521K = &H900
            MB9BF522K = &H901
            MB9BF524K = &H902

            'STM8S003F3
            STM8S003F3 = &HA00
            STM8S005K6 = &HA10

            'NRF
            NRF51822_XXAA = &HB00
            NRF51822_XXAB = &HB01
            NRF51822_XXAC = &HB02

            TLE9877QXA40 = &HC00
            TLE9879QXA40 = &HC01

            'Cypress
            CY8C4126AZI_455 = &HD00

            GD32E230K4 = &HE00
            GD32E230K6 = &HE01
            GD32E230K8 = &HE02
        End Enum

        <EditorBrowsable(EditorBrowsableState.Always)>
        Enum enCPUTypesRenesas
            Renesas_21257
            Renesas_21258
        End Enum

        <EditorBrowsable(EditorBrowsableState.Always)>
        Structure StructBootloaderInfo
            Public BootloaderType As EnumBootloader
            Public MultiDeviceSupport As Boolean
            Public MultiCastSupport As Boolean

            Public SWVersion As Version
            ''' <summary>
            ''' This is typed as [Enum] so it can hold values from different enums. It stays Nothing
            ''' unless it is assigned or New(True) is used; ToFullString then writes an empty value.
            ''' </summary>
            Public MCUModel As [Enum]
            Public SpecificBootloaderInfo As Object

            ''' <summary>
            ''' A structure always has an implicit parameterless constructor that leaves the
            ''' references Nothing and the flags False. Passing True fills in defined defaults
            ''' instead, while passing False gives the same result as that implicit constructor.
            ''' </summary>
            Public Sub New(bInit As Boolean)
                If bInit = True Then
                    Me.BootloaderType = EnumBootloader.None
                    Me.SWVersion = New Version(0, 0, 0, 0)
                    Me.MCUModel = enMCUModel.UNKNOWN
                    Me.SpecificBootloaderInfo = New Object
                    MultiDeviceSupport = False
                    MultiCastSupport = False
                End If
            End Sub

            ''' <summary>
            ''' Writes one "label, tabs, value" line per field, with tab counts varying by label
            ''' length so the values line up. SWVersion uses ?. as well, so a structure that was
            ''' never initialised prints an empty version rather than throwing.
            ''' SpecificBootloaderInfo is not written. Example: a True-initialised value yields
            ''' "BootloaderType:" followed by two tabs and "None".
            ''' </summary>
            Public Function ToFullString() As String
                Dim strBuilder As New Text.StringBuilder
                strBuilder.AppendLine("Type:" & New String(vbTab, 3) & "Bootloader")
                strBuilder.AppendLine("BootloaderType:" & New String(vbTab, 2) & BootloaderType.ToString)
                strBuilder.AppendLine("SWVersion:" & New String(vbTab, 2) & SWVersion?.ToString)
                strBuilder.AppendLine("MCUModel:" & New String(vbTab, 2) & MCUModel?.ToString)
                strBuilder.AppendLine("MultiDeviceSupport:" & New String(vbTab, 1) & MultiDeviceSupport.ToString)
                strBuilder.AppendLine("MultiCastSupport:" & New String(vbTab, 2) & MultiCastSupport.ToString)

                Return strBuilder.ToString
            End Function
        End Structure

        ''' <summary>
        ''' Reading this returns a copy of the structure, so assign a whole StructBootloaderInfo to
        ''' change it rather than setting one field through the property.
        ''' </summary>
        Property BootloaderVersionInfo As StructBootloaderInfo
        Structure SFlashDataRange
            ''' <summary>
            ''' The range is inclusive at both ends, so intSize is always derived as end minus start
            ''' plus one.
            ''' </summary>
            Private intStartAddress, intEndAddress, intSize As Integer

            ''' <summary>
            ''' Example: start &amp;H1000 and end &amp;H1FFF give a size of &amp;H1000 (4096).
            ''' </summary>
            Public Sub New(ByVal iStartAddress As Integer, ByVal iEndAddress As Integer)
                intStartAddress = iStartAddress
                intEndAddress = iEndAddress
                intSize = intEndAddress - intStartAddress + 1
            End Sub

            ''' <summary>
            ''' Chosen over the other constructor when the second argument is a UInteger. Example:
            ''' start &amp;H1000 with size 16 gives end &amp;H100F. A size of zero gives an end one
            ''' below the start. CInt throws OverflowException for sizes above Integer.MaxValue.
            ''' </summary>
            Public Sub New(ByVal iStartAddress As Integer, ByVal iSize As UInteger)
                intStartAddress = iStartAddress
                intSize = CInt(iSize)
                intEndAddress = intStartAddress + intSize - 1
            End Sub

            Public Property StartAddress() As Integer
                Get
                    Return intStartAddress
                End Get
                Set(ByVal value As Integer)
                    ' The end address stays fixed, so raising the start shrinks the range. Once
                    ' the start passes the end, the size drops to zero or below.
                    intStartAddress = value
                    intSize = intEndAddress - intStartAddress + 1
                End Set
            End Property

            Public Property EndAddress() As Integer
                Get
                    Return intEndAddress
                End Get
                Set(ByVal value As Integer)
                    ' The start address stays fixed here, so the size follows the new end in the
                    ' same way.
                    intEndAddress = value
                    intSize = intEndAddress - intStartAddress + 1
                End Set
            End Property

            ''' <summary>
            ''' There is no setter because the size can only change through the two bounds.
            ''' </summary>
            Public ReadOnly Property Size As Integer
                Get
                    Return intSize
                End Get
            End Property
        End Structure

        Shadows Function InitSerialInterface() As SCommunicationError
        Shadows Function Connect() As SCommunicationError
        Shadows Function Disconnect() As SCommunicationError

        Shadows Function IsAlive() As Boolean

        ''' <summary>
        ''' All three overloads return their results through ByRef arguments rather than through the
        ''' return value.
        ''' </summary>
        Function GetVersion(ByRef oBootloaderVersion As Version) As Boolean
        Function GetVersion(ByRef oBootloaderInfo As StructBootloaderInfo) As Boolean
        Function GetVersion(ByRef oBootloaderVersion As Version, ByRef oBootloaderInfo As StructBootloaderInfo) As Boolean

        Function GetDeviceType() As EnumBootloaderClass

        ''' <remarks>use specific derivation for specific download functions</remarks>
        Function DownloadKeySetEncrytped(ByVal bArray() As Byte) As SCommunicationError

        Function SetAddress(ByVal aAddress As Byte) As Boolean
        Property SendAddressPPPMulticast() As Byte()

        Property ReceiveAddressPPPMulticast() As Byte()

    End Interface
End Namespace
