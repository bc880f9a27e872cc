' Builds the fixed-layout command frames a handset would send and passes each one to
' SendHandsetCommand, returning that call's SCommunicationError to the caller. Frames come from
' public byte tables, most of them indexed by motor group, memory slot, channel or program. Fixed
' frames are sent as stored. Parameterised frames are cloned, have payload bytes overwritten
' (16-bit values high byte first), and get their last byte recomputed as the XOR of every byte
' before it. Each Send method first checks its index against the MAX_NUM_* instance fields and
' returns ERR_PARAMETER_VALUE_MOTOR_GROUP without sending anything when the check fails. The
' limits and tables are public instance fields, so row counts, limits and zeroed template
' checksums must stay in step. The private Show... helpers forward debug and trace output to
' Communication, tagged with this class's debug name.
Option Explicit On
Option Strict On

Namespace GarroVik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Partial Public MustInherit Class DORTERIOVirtualHandset
    Implements ILDPVirtualHandset

    ' ---------------------------------------------------------------------------------------
    ' * MEMBER
    ' ---------------------------------------------------------------------------------------
    Private Shared ReadOnly C_DEBUG_NAME As String = "DORTERIOVirtualHandset"

    ''' <summary>
    ''' Forwards a verbose debug text to Communication.ShowVerboseDebugMessage, putting C_DEBUG_NAME
    ''' in front so the output identifies this class as its source; iDebugLevel and bTrace are
    ''' passed through unchanged.
    ''' </summary>
    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub

    ''' <summary>
    ''' Byte-array overload of the verbose helper, for logging a frame together with the text under
    ''' the same C_DEBUG_NAME tag.
    ''' </summary>
    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub

    ''' <summary>
    ''' Exception overload: the exception goes first and the text second, in the same order the
    ''' Communication overload it calls expects.
    ''' </summary>
    Private Shared Sub ShowVerboseDebugMessage(ByVal e As System.Exception, ByVal s As String, ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub

    ''' <summary>
    ''' Trace counterpart of the verbose helpers, without a debug level; always tagged with
    ''' C_DEBUG_NAME.
    ''' </summary>
    Private Shared Sub ShowTraceMessage(ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub

    ''' <summary>
    ''' Trace overload that also hands on a byte array, such as a command frame.
    ''' </summary>
    Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub

    ''' <summary>
    ''' Trace overload for an exception plus context text, tagged like the others.
    ''' </summary>
    Private Shared Sub ShowTraceMessage(ByVal e As System.Exception, ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub


    ' ---------------------------------------------------------------------------------------
    ' * Constants
    ' ---------------------------------------------------------------------------------------
    ' ----------------------------------------------------------------------------------------------------------------------
    ' -- Allgemeine Befehle
    Public MAX_NUM_MOTOR_GROUPS As Int32 = 10           ' A 1600 has only 4 groups (from version 1601)
    ''' <summary>
    ''' Upper bound, exclusive, for the memory-slot index in SendMoveToMemoPos, its DoubleClick and
    ''' Automatic variants and SendSaveMemoCmd. The default of 6 accepts 0..5. That exactly fills
    ''' the six rows of CMD_SaveMemoNum, so raising it would let SendSaveMemoCmd index past that
    ''' table.
    ''' </summary>
    Public MAX_NUM_MEMO_POSITIONS As Int32 = 6          ' A 1600 has only 1(start of version 1601: 0/2/3) stored position(s)
    ''' <summary>
    ''' Exclusive bound for the heating channel index. The default of 5 equals the row count of both
    ''' CMD_HeatingChannelStart and CMD_HeatingXOff, so valid channels are 0..4.
    ''' </summary>
    Public MAX_NUM_HEATING_CHANNEL As Int32 = 5
    ''' <summary>
    ''' Exclusive bound for the massage channel in SendMassageIntensity. The default of 10 matches
    ''' the ten rows of CMD_MassageIntensity.
    ''' </summary>
    Public MAX_NUM_MASSAGE_CHANNEL As Int32 = 10
    ''' <summary>
    ''' Compared against the intensity byte with &gt;=, so values 0..239 pass and 240..255 are
    ''' rejected.
    ''' </summary>
    Public MAX_NUM_MASSAGE_INTENSITY As Int32 = 240
    ''' <summary>
    ''' Exclusive bound for the program index. The default of 6 matches the six rows in each of the
    ''' two massage program tables.
    ''' </summary>
    Public MAX_NUM_MASSAGE_PROGRAM As Int32 = 6
    ''' <summary>
    ''' Used with &gt;= in SendMassageProgramStartPeriod (0..239 allowed) but with &gt; in
    ''' SendMassageProgramStartPeriodLiberty (0..240 allowed).
    ''' </summary>
    Public MAX_NUM_MASSAGE_PERIOD As Int32 = 240


    ' ----------------------------------------------------------------------------------------------------------------------------------
    ' - View1662: !! These commands do NOT work for the A1600 !!
    Public CMD_MoveUpMG()() As Byte = { _
      New Byte() {&H94S, &H51S, &H0S, &H0S, &HC5S} _
    , New Byte() {&H94S, &H51S, &H1S, &H0S, &HC4S} _
    , New Byte() {&H94S, &H51S, &H2S, &H0S, &HC7S} _
    , New Byte() {&H94S, &H51S, &H3S, &H0S, &HC6S} _
    , New Byte() {&H94S, &H51S, &H4S, &H0S, &HC1S} _
    , New Byte() {&H94S, &H51S, &H5S, &H0S, &HC0S} _
    , New Byte() {&H94S, &H51S, &H6S, &H0S, &HC3S} _
    , New Byte() {&H94S, &H51S, &H7S, &H0S, &HC2S} _
    , New Byte() {&H94S, &H51S, &H8S, &H0S, &HCDS} _
    , New Byte() {&H94S, &H51S, &H9S, &H0S, &HCCS} _
    }
    ''' <summary>
    ''' Ten rows indexed by motor group, sent by SendMoveDownCmd exactly as stored with their
    ''' precomputed last byte. The layout matches CMD_MoveUpMG except for the second byte and the
    ''' final byte, so edits to a row must keep that last byte consistent.
    ''' </summary>
    Public CMD_MoveDownMG()() As Byte = { _
      New Byte() {&H94S, &H52S, &H0S, &H0S, &HC6S} _
    , New Byte() {&H94S, &H52S, &H1S, &H0S, &HC7S} _
    , New Byte() {&H94S, &H52S, &H2S, &H0S, &HC4S} _
    , New Byte() {&H94S, &H52S, &H3S, &H0S, &HC5S} _
    , New Byte() {&H94S, &H52S, &H4S, &H0S, &HC2S} _
    , New Byte() {&H94S, &H52S, &H5S, &H0S, &HC3S} _
    , New Byte() {&H94S, &H52S, &H6S, &H0S, &HC0S} _
    , New Byte() {&H94S, &H52S, &H7S, &H0S, &HC1S} _
    , New Byte() {&H94S, &H52S, &H8S, &H0S, &HCES} _
    , New Byte() {&H94S, &H52S, &H9S, &H0S, &HCFS} _
    }

    ' - 0x55 Move to memory number: 0..6
    Public CMD_MoveMemoNum()() As Byte = { _
      New Byte() {&H94S, &H55S, &H0S, &H0S, &HC1S} _
    , New Byte() {&H94S, &H55S, &H1S, &H0S, &HC0S} _
    , New Byte() {&H94S, &H55S, &H2S, &H0S, &HC3S} _
    , New Byte() {&H94S, &H55S, &H3S, &H0S, &HC2S} _
    , New Byte() {&H94S, &H55S, &H4S, &H0S, &HC5S} _
    , New Byte() {&H94S, &H55S, &H5S, &H0S, &HC4S} _
    , New Byte() {&H94S, &H55S, &H6S, &H0S, &HC7S} _
    }

    ' - 0x5c Move moving table to memory number (as handset double click)
    Public CMD_MoveMemoNumDoubleClick()() As Byte = { _
      New Byte() {&H94S, &H5CS, &H0S, &H0S, &HC8S} _
    , New Byte() {&H94S, &H5CS, &H1S, &H0S, &HC9S} _
    , New Byte() {&H94S, &H5CS, &H2S, &H0S, &HCAS} _
    , New Byte() {&H94S, &H5CS, &H3S, &H0S, &HCBS} _
    , New Byte() {&H94S, &H5CS, &H4S, &H0S, &HCCS} _
    , New Byte() {&H94S, &H5CS, &H5S, &H0S, &HCDS} _
    , New Byte() {&H94S, &H5CS, &H6S, &H0S, &HCES} _
    }

    ' - 0x5c Move moving table to memory number (as handset automatic move)
    Public CMD_MoveMemoNumAutomatic()() As Byte = { _
      New Byte() {&H94S, &H5CS, &H0S, &H1S, &HC9S} _
    , New Byte() {&H94S, &H5CS, &H1S, &H1S, &HC8S} _
    , New Byte() {&H94S, &H5CS, &H2S, &H1S, &HCBS} _
    , New Byte() {&H94S, &H5CS, &H3S, &H1S, &HCAS} _
    , New Byte() {&H94S, &H5CS, &H4S, &H1S, &HCDS} _
    , New Byte() {&H94S, &H5CS, &H5S, &H1S, &HCCS} _
    , New Byte() {&H94S, &H5CS, &H6S, &H1S, &HCFS} _
    }

    ' New Byte() {&H94S, &H5BS, Byte iMotorGroup, &HABS, "XOR CHKSUM" }
    Public CMD_SaveMemoNum()() As Byte = { _
      New Byte() {&H94S, &H5BS, &H0S, &H0S, &HCFS} _
    , New Byte() {&H94S, &H5BS, &H1S, &H0S, &HCES} _
    , New Byte() {&H94S, &H5BS, &H2S, &H0S, &HCDS} _
    , New Byte() {&H94S, &H5BS, &H3S, &H0S, &HCCS} _
    , New Byte() {&H94S, &H5BS, &H4S, &H0S, &HCBS} _
    , New Byte() {&H94S, &H5BS, &H5S, &H0S, &HCAS} _
    }

    ' - 0x5f Move moving table to max. height (as handset automatic move)
    Public CMD_MoveToHeightAutomaticMax()() As Byte = { _
      New Byte() {&H96S, &H5FS, &H0S, &H1S, &H7FS, &HFFS, &H48S} _
    , New Byte() {&H96S, &H5FS, &H1S, &H1S, &H7FS, &HFFS, &H49S} _
    , New Byte() {&H96S, &H5FS, &H2S, &H1S, &H7FS, &HFFS, &H4AS} _
    , New Byte() {&H96S, &H5FS, &H3S, &H1S, &H7FS, &HFFS, &H4BS} _
    , New Byte() {&H96S, &H5FS, &H4S, &H1S, &H7FS, &HFFS, &H4CS} _
    , New Byte() {&H96S, &H5FS, &H5S, &H1S, &H7FS, &HFFS, &H4DS} _
    , New Byte() {&H96S, &H5FS, &H6S, &H1S, &H7FS, &HFFS, &H4ES} _
    , New Byte() {&H96S, &H5FS, &H7S, &H1S, &H7FS, &HFFS, &H4FS} _
    , New Byte() {&H96S, &H5FS, &H8S, &H1S, &H7FS, &HFFS, &H40S} _
    , New Byte() {&H96S, &H5FS, &H9S, &H1S, &H7FS, &HFFS, &H41S} _
    }

    ' - 0x5f Move moving table to min. height (as handset automatic move)
    Public CMD_MoveToHeightAutomaticMin()() As Byte = { _
      New Byte() {&H96S, &H5FS, &H0S, &H1S, &H80S, &H0S, &H48S} _
    , New Byte() {&H96S, &H5FS, &H1S, &H1S, &H80S, &H0S, &H49S} _
    , New Byte() {&H96S, &H5FS, &H2S, &H1S, &H80S, &H0S, &H4AS} _
    , New Byte() {&H96S, &H5FS, &H3S, &H1S, &H80S, &H0S, &H4BS} _
    , New Byte() {&H96S, &H5FS, &H4S, &H1S, &H80S, &H0S, &H4CS} _
    , New Byte() {&H96S, &H5FS, &H5S, &H1S, &H80S, &H0S, &H4DS} _
    , New Byte() {&H96S, &H5FS, &H6S, &H1S, &H80S, &H0S, &H4ES} _
    , New Byte() {&H96S, &H5FS, &H7S, &H1S, &H80S, &H0S, &H4FS} _
    , New Byte() {&H96S, &H5FS, &H8S, &H1S, &H80S, &H0S, &H40S} _
    , New Byte() {&H96S, &H5FS, &H9S, &H1S, &H80S, &H0S, &H41S} _
    }

    ''' <summary>
    ''' Template for SendMoveToPositionDoubleClick. Row n holds n in byte 2 and 0 in byte 3. That
    ''' method clears the stored last byte, overwrites bytes 4-5 with the position and recomputes
    ''' the checksum, so only bytes 0..3 of these rows reach the wire unchanged.
    ''' </summary>
    Public CMD_MoveToHeightMin()() As Byte = { _
      New Byte() {&H96S, &H5FS, &H0S, &H0S, &H80S, &H0S, &H49S} _
    , New Byte() {&H96S, &H5FS, &H1S, &H0S, &H80S, &H0S, &H48S} _
    , New Byte() {&H96S, &H5FS, &H2S, &H0S, &H80S, &H0S, &H4BS} _
    , New Byte() {&H96S, &H5FS, &H3S, &H0S, &H80S, &H0S, &H4AS} _
    , New Byte() {&H96S, &H5FS, &H4S, &H0S, &H80S, &H0S, &H4DS} _
    , New Byte() {&H96S, &H5FS, &H5S, &H0S, &H80S, &H0S, &H4CS} _
    , New Byte() {&H96S, &H5FS, &H6S, &H0S, &H80S, &H0S, &H4FS} _
    , New Byte() {&H96S, &H5FS, &H7S, &H0S, &H80S, &H0S, &H4ES} _
    , New Byte() {&H96S, &H5FS, &H8S, &H0S, &H80S, &H0S, &H41S} _
    , New Byte() {&H96S, &H5FS, &H9S, &H0S, &H80S, &H0S, &H40S} _
    }

    ''' <summary>
    ''' One row per motor group with zeroed payload and last byte. SendSetMemoPosition fills bytes
    ''' 3..5 and computes byte 6. The zero last byte is required because the checksum loop XORs into
    ''' it.
    ''' </summary>
    Public CMD_SetMemoPosition()() As Byte = { _
      New Byte() {&H96S, &H5DS, &H0S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H1S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H2S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H3S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H4S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H5S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H6S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H7S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H8S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H5DS, &H9S, &H0S, &H0S, &H0S, &H0S} _
    }


    ' A lot of commands are now sent with a handset protocol; see also ILDPDevice.H2DProtHandset
    ' - Send 149/94 "Move to position the moving table"
    ' - It looks that the real handset sends permanently the same move to position command
    ' - iCommand: &HACS = 172, &HADS = 173
    Public CMD_MoveToHeight()() As Byte = { _
      New Byte() {&H95S, &H5ES, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H1S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H2S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H3S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H4S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H5S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H6S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H7S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H8S, &H0S, &H0S, &H0S} _
    , New Byte() {&H95S, &H5ES, &H9S, &H0S, &H0S, &H0S} _
    }
    '0x95 0x5E ??? 0x00 0x83 MMMM CHKSUM                    --> SET CONTAINER SHELF STOPS

    '0x94 0x41 <MG> 0x00 CHKSUM                             --> CANCEL CONTAINER SHELF STOPS
    Public CMD_SetContainerShelfStop()() As Byte = { _
      New Byte() {&H94S, &H41S, &H0S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H1S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H2S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H3S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H4S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H5S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H6S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H7S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H8S, &H0S, &H0S} _
    , New Byte() {&H94S, &H41S, &H9S, &H0S, &H0S} _
    }
    '0x96 0x42 <MG> 0x00 MMMM CHKSUM                        --> CANCEL CONTAINER SHELF STOPS AND MOVE TO POSITION
    Public CMD_SendSetContainerShelfStopToPosition()() As Byte = { _
      New Byte() {&H96S, &H42S, &H0S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H1S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H2S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H3S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H4S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H5S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H6S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H7S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H8S, &H0S, &H0S, &H0S, &H0S} _
    , New Byte() {&H96S, &H42S, &H9S, &H0S, &H0S, &H0S, &H0S} _
    }

    ' - Command with data length 0 ==> no CHKSUM
    Public CMD_ForceDisplayUpdate() As Byte = {&H92S, &H3S, &H91S}

    ' - 0x94, 0x43, ...., 0x00, CHKSUM: Buttons
    Public CMD_MultiButtons() As Byte = { &H94S, &H43S, &H0S, &H0S, &H0S }   ' Multiple key commands

    ' - 0xD3: S key pressed
    Public CMD_SKey() As Byte = {148, 67, 4, 0, 211}
    ''' <summary>
    ''' Fixed long-press frame written in decimal, sent as stored by SendSKeyLong. It differs from
    ''' CMD_SKey only in the third byte and the final byte.
    ''' </summary>
    Public CMD_SKeyLong() As Byte = {148, 67, 28, 0, 203}

    ' - 0xD7: Stop movement!
    Public CMD_StopMovement() As Byte = {&H94S, &H43S, &H0S, &H0S, &HD7S}

    ' - 0x94 0x6A bIntensity -- Kanal (11 bis 15) --, bIntensität (0 bis 5) --
    Public CMD_HeatingChannelStart()() As Byte = { _
      New Byte() {&H94S, &H6AS, &H0S, &H0S, &H0S} _
    , New Byte() {&H94S, &H6AS, &H1S, &H0S, &H0S} _
    , New Byte() {&H94S, &H6AS, &H2S, &H0S, &H0S} _
    , New Byte() {&H94S, &H6AS, &H3S, &H0S, &H0S} _
    , New Byte() {&H94S, &H6AS, &H4S, &H0S, &H0S} _
    }

    ''' <summary>
    ''' Fixed frame sent as stored by SendHeatAllOff, with no channel selection.
    ''' </summary>
    Public CMD_HeatingAllOff() As Byte = {&H94S, &H66S, &H0S, &H0S, &HF2S}

    ''' <summary>
    ''' Template rows indexed by massage channel. Byte 3 receives the intensity and byte 4 the
    ''' checksum, so both must stay zero here.
    ''' </summary>
    Public CMD_MassageIntensity()() As Byte = { _
      New Byte() {&H94S, &H85S, &H0S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H1S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H2S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H3S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H4S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H5S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H6S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H7S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H8S, &H0S, &H0S} _
    , New Byte() {&H94S, &H85S, &H9S, &H0S, &H0S} _
    }

    ''' <summary>
    ''' Template rows indexed by massage program. Byte 3 receives the period duration and byte 4
    ''' starts at zero for the XOR.
    ''' </summary>
    Public CMD_MassageProgramStartPeriod()() As Byte = { _
      New Byte() {&H94S, &H8DS, &H0S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8DS, &H1S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8DS, &H2S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8DS, &H3S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8DS, &H4S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8DS, &H5S, &H0S, &H0S} _
    }

    ''' <summary>
    ''' Same layout as CMD_MassageProgramStartPeriod except for the second byte, which lets
    ''' SendMassageProgramStartPeriodLiberty share that method's construction.
    ''' </summary>
    Public CMD_MassageProgramStartPeriodLiberty()() As Byte = { _
      New Byte() {&H94S, &H8CS, &H0S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8CS, &H1S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8CS, &H2S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8CS, &H3S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8CS, &H4S, &H0S, &H0S} _
    , New Byte() {&H94S, &H8CS, &H5S, &H0S, &H0S} _
    }

    ''' <summary>
    ''' Fixed frame sent as stored by SendMassageAllOff.
    ''' </summary>
    Public CMD_MassageAllOff() As Byte = {&H94S, &H86S, &H0S, &H0S, &H12S}

    ' - 0x94 0x53, 0x00, 0x00, CHKSUM -- 0x00 = all operational groups
    Public CMD_MoveMotGrpCombUpCmd() As Byte = {&H94S, &H53S, &H0S, &H0S, &H0S}
    ''' <summary>
    ''' Template for SendMoveMotGrpCombDownCmd. Bytes 2-3 are replaced by the 16-bit group value and
    ''' byte 4 by the XOR checksum. It differs from the up template only in the second byte.
    ''' </summary>
    Public CMD_MoveMotGrpCombDownCmd() As Byte = {&H94S, &H54S, &H0S, &H0S, &H0S}


    ' - Recorded 02.11.2006
    Public CMD_S0Command() As Byte = {&H94S, &H8S, &H1S, &H0S, &H9DS}

    ' - Recorded 04.04.2007
    Public CMD_ForceResetMovement() As Byte = { &H94S, &H8S, &H2S, &H0S, &H9ES } '09EH bei Entw.stand 07W36

    ' - 0x94 0x95 0x00 0x0F CHK --> Light active
    Public CMD_LightOn() As Byte = {&H94S, &H95S, &H0S, &HFS, &HES}

    ' - 0x94 0x95 0x00 0x00 CHK --> Light offf
    Public CMD_LightOff() As Byte = {&H94S, &H95S, &H0S, &H0S, &H1S}

    ' - Simplicity Program  < Actually only found in firmware 0.7.20 >
    '      p1  MoveToPositionX  MotorGroup 15 (=> see also version < 1.2.3
    '      p2  SetPosition      MemoryPosition = 0 (=> see also version < 1.2.3
    ' <new version 1.2.3>
    '      p1  MoveToPositionX  MotorGroup 14
    ' </new version 1.2.3>
    '      p3  MoveToPositionX  MotorGroup 0
    Public CMD_SendMoveToPositionSimplicityDoubleClick() As Byte = {&H96S, &H5FS, &HFS, &H0S, &H0S, &H0S, &H0S}  ' Falldetection

    ' - 00:Normal / 01:Direkter Menüzugriff 02:All was set
    Public CMD_DirectMenuAccess() As Byte = { &H94S, &H28S, &H0S, &H0S, &H0S }

    ' - Switch off heating channel
    Public CMD_HeatingXOff()() As Byte = { _
      New Byte() {&H94S, &H65S, &H0S, &H0S, &HF1S} _
    , New Byte() {&H94S, &H65S, &H1S, &H0S, &HF0S} _
    , New Byte() {&H94S, &H65S, &H2S, &H0S, &HF3S} _
    , New Byte() {&H94S, &H65S, &H3S, &H0S, &HF2S} _
    , New Byte() {&H94S, &H65S, &H4S, &H0S, &HF5S} _
    }

    ' ---------------------------------------------------------------------------------------
    ' * PROPERTIES
    ' ---------------------------------------------------------------------------------------
    ' - None


    ' ---------------------------------------------------------------------------------------
    ' * METHODS
    ' ---------------------------------------------------------------------------------------
    Public Function SendMoveUpCmd(Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveUpCmd

        ' sReturn starts as ERR_NO_ERROR but is replaced by SendHandsetCommand's result. The
        ' checks below return early, so a bad index sends nothing. With the default limit the
        ' accepted groups are 0..9, matching the ten rows of CMD_MoveUpMG; 10 is rejected instead
        ' of causing an IndexOutOfRangeException.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_MoveUpMG(iMotorGroup))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Mirror of SendMoveUpCmd built on CMD_MoveDownMG, with the same 0..MAX_NUM_MOTOR_GROUPS-1
    ''' range. The selected row is sent as stored, with no clone or checksum step.
    ''' </summary>
    Public Function SendMoveDownCmd(Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
       Implements ILDPVirtualHandset.SendMoveDownCmd

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_MoveDownMG(iMotorGroup))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Builds a combined-group command from a group value rather than a single index. Only negative
    ''' values are rejected; there is no upper bound, and the masks below drop every bit above the
    ''' low 16.
    ''' </summary>
    Public Function SendMoveMotGrpCombUpCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements ILDPVirtualHandset.SendMoveMotGrpCombUpCmd

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (enMotorGroups < 0) Then Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))

        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MoveMotGrpCombUpCmd.Clone(), Byte())

        ' Splits the low 16 bits high byte first: a value of &H0102 puts 1 in byte 2 and 2 in byte
        ' 3.
        bCmd(2) = CByte(((enMotorGroups And &HFF00) >> 8))
        bCmd(3) = CByte((enMotorGroups And &HFF))

        ' The template's last byte is zero, so after the loop it equals the XOR of bytes
        ' 0..Length-2. Working on the clone keeps the shared template's last byte at zero. XORing
        ' into the field itself would leave this checksum behind and corrupt the next call.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Same construction as SendMoveMotGrpCombUpCmd, using CMD_MoveMotGrpCombDownCmd. The checksum
    ''' is recomputed, so the different second byte carries into the final byte.
    ''' </summary>
    Public Function SendMoveMotGrpCombDownCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements ILDPVirtualHandset.SendMoveMotGrpCombDownCmd
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (enMotorGroups < 0) Then Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))

        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MoveMotGrpCombDownCmd.Clone(), Byte())

        ' Same high-then-low split as the up command; bits of the group value above &HFFFF are
        ' lost here.
        bCmd(2) = CByte(((enMotorGroups And &HFF00) >> 8))
        bCmd(3) = CByte((enMotorGroups And &HFF))

        ' Byte 4 ends as the XOR of bytes 0..3, because the cloned template starts it at zero.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Memory slot must be 0..MAX_NUM_MEMO_POSITIONS-1, so 0..5 by default, although
    ''' CMD_MoveMemoNum has seven rows. A limit of 7 would make row 6 reachable; anything higher
    ''' indexes past the table. Out-of-range slots report the motor group error code.
    ''' </summary>
    Public Function SendMoveToMemoPos(Optional ByVal iMemoPos As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToMemoPos

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMemoPos < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMemoPos >= MAX_NUM_MEMO_POSITIONS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_MoveMemoNum(iMemoPos))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Same slot checks as SendMoveToMemoPos, selecting from CMD_MoveMemoNumDoubleClick. The row is
    ''' sent as stored with its precomputed last byte.
    ''' </summary>
    Public Function SendMoveToMemoPosDoubleClick(Optional ByVal iMemoPos As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToMemoPosDoubleClick

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMemoPos < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMemoPos >= MAX_NUM_MEMO_POSITIONS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_MoveMemoNumDoubleClick(iMemoPos))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Selects from CMD_MoveMemoNumAutomatic, whose rows differ from the double-click table only in
    ''' the fourth byte (1 instead of 0) and the matching final byte.
    ''' </summary>
    Public Function SendMoveToMemoPosAutomatic(Optional ByVal iMemoPos As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToMemoPosAutomatic

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMemoPos < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMemoPos >= MAX_NUM_MEMO_POSITIONS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_MoveMemoNumAutomatic(iMemoPos))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Builds a 6-byte frame from the group's CMD_MoveToHeight row. Byte 2 keeps the group index
    ''' from the template, bytes 3 and 4 take the position, and byte 5 takes the checksum.
    ''' </summary>
    Public Function SendMoveToPosition(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToPosition

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MoveToHeight(iMotorGroup).Clone(), Byte())

        ' The Short is widened to Int32 before the And, so a negative position becomes its
        ' two's-complement bytes: -2 gives &HFF then &HFE, and 300 gives 1 then 44. Both results
        ' are within 0..255, so CByte cannot overflow.
        bCmd(3) = CByte(((iPositionInPulses And &HFF00) >> 8))
        bCmd(4) = CByte((iPositionInPulses And &HFF))

        ' The template's last byte is zero, so byte 5 ends as byte 0 Xor byte 1 Xor byte 2 Xor
        ' byte 3 Xor byte 4.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Uses the 7-byte CMD_MoveToHeightMin row as its template: byte 2 is the group, byte 3 is the
    ''' template's 0, bytes 4-5 are the position and byte 6 is the checksum. It differs from the
    ''' position form of SendMoveToPositionAutomatic only in byte 3, which is 1 in that method's
    ''' template.
    ''' </summary>
    Public Function SendMoveToPositionDoubleClick(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToPositionDoubleClick

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MoveToHeightMin(iMotorGroup).Clone(), Byte())
        ' These template rows carry a precomputed last byte. The loop below XORs into whatever is
        ' already there, so without clearing it first the old value would be folded into the new
        ' checksum.
        bCmd(bCmd.Length - 1) = CByte(0)

        ' Replaces the fixed bytes 4-5 of the template with the requested position, high byte
        ' first, using the same split as SendMoveToPosition.
        bCmd(4) = CByte(((iPositionInPulses And &HFF00) >> 8))
        bCmd(5) = CByte((iPositionInPulses And &HFF))

        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Same layout and steps as SendMoveToPositionDoubleClick, but cloned from
    ''' CMD_MoveToHeightAutomaticMin, so byte 3 stays 1.
    ''' </summary>
    Public Function SendMoveToPositionAutomatic(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToPositionAutomatic

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MoveToHeightAutomaticMin(iMotorGroup).Clone(), Byte())
        ' Cleared for the same reason as in SendMoveToPositionDoubleClick: the stored last byte
        ' would otherwise be mixed into the recomputed one.
        bCmd(bCmd.Length - 1) = CByte(0)

        bCmd(4) = CByte(((iPositionInPulses And &HFF00) >> 8))
        bCmd(5) = CByte((iPositionInPulses And &HFF))

        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Overload that moves toward an end position instead of a given one. UPWARDS sends the group's
    ''' CMD_MoveToHeightAutomaticMax row and DOWNWARDS its CMD_MoveToHeightAutomaticMin row, each as
    ''' stored with its own last byte.
    ''' </summary>
    Public Function SendMoveToPositionAutomatic(ByVal oDirection As ILDPVirtualHandset.enMoveDirection, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendMoveToPositionAutomatic

        ' Stays ERR_NO_ERROR when oDirection matches neither case, so an unlisted direction sends
        ' nothing and still reports no error.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Send command
        Select Case oDirection
            Case ILDPVirtualHandset.enMoveDirection.UPWARDS
                sReturn = SendHandsetCommand(CMD_MoveToHeightAutomaticMax(iMotorGroup))
            Case ILDPVirtualHandset.enMoveDirection.DOWNWARDS
                sReturn = SendHandsetCommand(CMD_MoveToHeightAutomaticMin(iMotorGroup))
        End Select

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Slot 0..MAX_NUM_MEMO_POSITIONS-1 indexes CMD_SaveMemoNum directly. With the default of 6
    ''' this covers all six rows exactly, and the row is sent as stored.
    ''' </summary>
    Public Function SendSaveMemoCmd(Optional ByVal iMemoNumber As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendSaveMemoCmd

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMemoNumber < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMemoNumber >= MAX_NUM_MEMO_POSITIONS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_SaveMemoNum(iMemoNumber))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' The memory number is bounded by a fixed 5 rather than MAX_NUM_MEMO_POSITIONS, so changing
    ''' that field does not affect this method. The motor group selects the CMD_SetMemoPosition row
    ''' and therefore supplies byte 2.
    ''' </summary>
    Public Function SendSetMemoPosition(ByVal iPositionInPulses As Short, ByVal iMemoNumber As Int32, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
                Implements ILDPVirtualHandset.SendSetMemoPosition

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMemoNumber < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMemoNumber > 5) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_SetMemoPosition(iMotorGroup).Clone(), Byte())

        ' After filling, byte 3 is the memory number, bytes 4-5 are the position high then low,
        ' and byte 6 is the XOR of bytes 0..5. For example, memory 2 with position 300 gives bytes
        ' 3..5 of 2, 1, 44. CByte cannot fail because the number was limited to 0..5.
        bCmd(3) = CByte(iMemoNumber)
        bCmd(4) = CByte(((iPositionInPulses And &HFF00) >> 8))
        bCmd(5) = CByte((iPositionInPulses And &HFF))

        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Byte 3 of the group's CMD_SetContainerShelfStop row becomes 1 when the flag is True and 0
    ''' when it is False. With no arguments, group 0 is sent with 1.
    ''' </summary>
    Public Function SendSetContainerShelfStop(Optional ByVal bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendSetContainerShelfStop

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_SetContainerShelfStop(iMotorGroup).Clone(), Byte())

        ' IIf returns Object, so the CByte conversion is needed under Option Strict.
        bCmd(3) = CByte(IIf(bSetContainerShelfStop, &H1, &H0))

        ' The template's last byte is zero, so byte 4 becomes the XOR of bytes 0..3, including the
        ' flag.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Starts from the group's CMD_SendSetContainerShelfStopToPosition row, whose payload is all
    ''' zero. Byte 3 gets the flag (1 or 0), bytes 4-5 get the position high then low, and byte 6
    ''' gets the checksum.
    ''' </summary>
    Public Function SendSetContainerShelfStopToPosition(ByVal iPositionInPulses As Short, Optional ByVal bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Int32 = 0) As SCommunicationError _
        Implements ILDPVirtualHandset.SendSetContainerShelfStopToPosition

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMotorGroup < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMotorGroup >= MAX_NUM_MOTOR_GROUPS) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command

        Dim bCmd() As Byte = CType(CMD_SendSetContainerShelfStopToPosition(iMotorGroup).Clone(), Byte())

        bCmd(3) = CByte(IIf(bSetContainerShelfStop, &H1, &H0))
        ' Same signed split as SendMoveToPosition: a negative Short yields its two's-complement
        ' high and low bytes.
        bCmd(4) = CByte(((iPositionInPulses And &HFF00) >> 8))
        bCmd(5) = CByte((iPositionInPulses And &HFF))

        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function


    ''' <summary>
    ''' Sends the three-byte CMD_ForceDisplayUpdate array as stored. Nothing is written to it, so no
    ''' clone is taken.
    ''' </summary>
    Public Function SendForceDisplayUpdate() As SCommunicationError _
        Implements ILDPVirtualHandset.SendForceDisplayUpdate

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command (no check sums here because the length = 0)
        sReturn = SendHandsetCommand(CMD_ForceDisplayUpdate)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Copies two caller bytes into a clone of CMD_MultiButtons in swapped order: bSend(1) goes to
    ''' byte 2 and bSend(0) to byte 3, so {&amp;H04, &amp;H00} yields bytes 2-3 of &amp;H00,
    ''' &amp;H04. bSend needs at least two elements; a shorter array throws IndexOutOfRangeException
    ''' and Nothing throws NullReferenceException before anything is sent. Extra elements are
    ''' ignored.
    ''' </summary>
    Public Function SendMultiButtons(ByVal bSend() As Byte) As SCommunicationError _
             Implements ILDPVirtualHandset.SendMultiButtons

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        Dim cmdSend() As Byte = CType(CMD_MultiButtons.Clone(), Byte())
        cmdSend(2) = bSend(1)
        cmdSend(3) = bSend(0)

        ' The template's last byte is zero, so the loop leaves byte 4 as the XOR of bytes 0..3.
        For i As Int32 = 0 To (cmdSend.Length - 2)
            cmdSend(cmdSend.Length - 1) = CByte(cmdSend(cmdSend.Length - 1) Xor cmdSend(i))
        Next
        sReturn = SendHandsetCommand(cmdSend)

        Return (sReturn)
    End Function

    ' - Press "S" key
    Public Function SendSKey() As SCommunicationError _
             Implements ILDPVirtualHandset.SendSKey
        ' CMD_SKey is passed as stored; no clone or checksum recomputation takes place.
        Return (SendHandsetCommand(CMD_SKey))
    End Function

    ' - Press "S" key long
    Public Function SendSKeyLong() As SCommunicationError _
             Implements ILDPVirtualHandset.SendSKeyLong
        ' Same as SendSKey, using CMD_SKeyLong.
        Return (SendHandsetCommand(CMD_SKeyLong))
    End Function

    Public Function SendStopMovement() As SCommunicationError _
        Implements ILDPVirtualHandset.SendStopMovement

        ' Takes no parameters, so there is nothing to check; the fixed CMD_StopMovement frame is
        ' sent as stored.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_StopMovement)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Channel 0..MAX_NUM_HEATING_CHANNEL-1 (0..4 by default) selects a CMD_HeatingXOff row, which
    ''' is sent as stored with its precomputed last byte.
    ''' </summary>
    Public Function SendHeatingChannelOff(ByVal iHeatingChannel As Int32) As SCommunicationError Implements ILDPVirtualHandset.SendHeatingChannelOff
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iHeatingChannel < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iHeatingChannel >= MAX_NUM_HEATING_CHANNEL) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_HeatingXOff(iHeatingChannel))

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Same channel range as SendHeatingChannelOff. bIntensity is not range-checked, so any byte
    ''' value is written into byte 3 of the CMD_HeatingChannelStart row.
    ''' </summary>
    Public Function SendHeatingChannelStart(ByVal iHeatingChannel As Int32, ByVal bIntensity As Byte) As SCommunicationError _
        Implements ILDPVirtualHandset.SendHeatingChannelStart

        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iHeatingChannel < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iHeatingChannel >= MAX_NUM_HEATING_CHANNEL) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If


        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_HeatingChannelStart(iHeatingChannel).Clone(), Byte())

        ' Byte 4 starts at zero in the template, so the loop makes it the XOR of bytes 0..3,
        ' including the new intensity.
        bCmd(3) = bIntensity
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Fixed frame passed as stored; no parameters and no checksum step.
    ''' </summary>
    Public Function SendHeatAllOff() As SCommunicationError Implements ILDPVirtualHandset.SendHeatAllOff
        Return (SendHandsetCommand(CMD_HeatingAllOff))
    End Function

    ''' <summary>
    ''' Three checks, all returning the motor group error code. The channel must be
    ''' 0..MAX_NUM_MASSAGE_CHANNEL-1, and the intensity must be below MAX_NUM_MASSAGE_INTENSITY, so
    ''' 0..239 with the default of 240.
    ''' </summary>
    Public Function SendMassageIntensity(ByVal iMassageChannel As Int32, ByVal bIntensity As Byte) As SCommunicationError Implements ILDPVirtualHandset.SendMassageIntensity
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMassageChannel < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMassageChannel >= MAX_NUM_MASSAGE_CHANNEL) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (bIntensity >= MAX_NUM_MASSAGE_INTENSITY) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MassageIntensity(iMassageChannel).Clone(), Byte())

        ' The intensity goes into byte 3 of the channel's row, and the XOR loop then covers it,
        ' leaving byte 4 as the XOR of bytes 0..3.
        bCmd(3) = bIntensity
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' The program (0..MAX_NUM_MASSAGE_PROGRAM-1) selects a CMD_MassageProgramStartPeriod row. The
    ''' duration must be below MAX_NUM_MASSAGE_PERIOD, so 0..239 by default, and 240 is rejected.
    ''' </summary>
    Public Function SendMassageProgramStartPeriod(ByVal iMassageProgram As Int32, ByVal bPeriodDuration As Byte) As SCommunicationError Implements ILDPVirtualHandset.SendMassageProgramStartPeriod
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMassageProgram < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMassageProgram >= MAX_NUM_MASSAGE_PROGRAM) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (bPeriodDuration >= MAX_NUM_MASSAGE_PERIOD) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MassageProgramStartPeriod(iMassageProgram).Clone(), Byte())

        ' The duration fills byte 3, and byte 4 is recomputed as the XOR of bytes 0..3.
        bCmd(3) = bPeriodDuration
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Same shape as SendMassageProgramStartPeriod, but from CMD_MassageProgramStartPeriodLiberty.
    ''' The duration check uses &gt; instead of &gt;=, so 240 is accepted here while the other
    ''' method rejects it.
    ''' </summary>
    Public Function SendMassageProgramStartPeriodLiberty(ByVal iMassageProgram As Int32, ByVal bPeriodDuration As Byte) As SCommunicationError Implements ILDPVirtualHandset.SendMassageProgramStartPeriodLiberty
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (iMassageProgram < 0) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (iMassageProgram >= MAX_NUM_MASSAGE_PROGRAM) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        ElseIf (bPeriodDuration > MAX_NUM_MASSAGE_PERIOD) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_MassageProgramStartPeriodLiberty(iMassageProgram).Clone(), Byte())

        ' The duration fills byte 3, and the loop recomputes byte 4 from the zero the template
        ' leaves there.
        bCmd(3) = bPeriodDuration
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function

    ''' <summary>
    ''' Fixed frame passed as stored, with no channel selection.
    ''' </summary>
    Public Function SendMassageAllOff() As SCommunicationError Implements ILDPVirtualHandset.SendMassageAllOff
        Return (SendHandsetCommand(CMD_MassageAllOff))
    End Function

    Public Function SendS0Command() As SCommunicationError _
        Implements ILDPVirtualHandset.SendS0Command

        ' Sends the fixed CMD_S0Command frame as stored and returns the send result.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_S0Command)

        Return (sReturn)
    End Function

    Public Function SendForceResetMovement() As SCommunicationError _
        Implements ILDPVirtualHandset.SendForceResetMovement

        ' Sends the fixed CMD_ForceResetMovement frame as stored; no parameters and no checksum
        ' step.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_ForceResetMovement)

        Return (sReturn)
    End Function


    ' - Switch on the light
    Public Function SendLightOn() As SCommunicationError Implements ILDPVirtualHandset.SendLightOn
        ' Sends CMD_LightOn as stored. SendLightOff uses CMD_LightOff, which differs in the fourth
        ' byte and the final byte.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_LightOn)

        Return (sReturn)
    End Function

    ' - Switch off the light
    Public Function SendLightOff() As SCommunicationError Implements ILDPVirtualHandset.SendLightOff
        ' Fixed frame as stored; the result of SendHandsetCommand is returned unchanged.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(CMD_LightOff)

        Return (sReturn)
    End Function

    ' - Move to position - Simplicity program
    Public Function SendMoveToPositionSimplicityDoubleClick(ByVal sMoveToHead As Short, ByVal sMoveToLeg As Short) As SCommunicationError Implements ILDPVirtualHandset.SendMoveToPositionSimplicityDoubleClick
        ' Head and leg values are limited to 0..255 so each fits in one byte; the Short masks then
        ' keep that low byte, so 200 becomes &HC8. The template fixes byte 2 and leaves byte 3
        ' zero, and no motor group parameter is taken.
        Dim sReturn As New SCommunicationError(ECommunicationError.ERR_NO_ERROR)

        ' ----------------------------------------------------------------------------------------
        ' - Check input parameters
        If (sMoveToHead < 0) OrElse (sMoveToHead > 255) OrElse (sMoveToLeg < 0) OrElse (sMoveToLeg > 255) Then
            Return (New SCommunicationError(ECommunicationError.ERR_PARAMETER_VALUE_MOTOR_GROUP))
        End If

        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_SendMoveToPositionSimplicityDoubleClick.Clone(), Byte())

        bCmd(4) = CByte(sMoveToHead And &HFFS)
        bCmd(5) = CByte(sMoveToLeg And &HFFS)
        ' The template's last byte is zero, so byte 6 ends as the XOR of bytes 0..5, including the
        ' head and leg values.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        sReturn = SendHandsetCommand(bCmd)

        Return (sReturn)
    End Function


    ' - Direkter Menüzugriff:
    ' - bMenuLevel  --> Menü-Ebene
    ' - bMenuItem   --> Menü-Punkt
    Public Function SendDirectMenuAcces(bMenuLevel As Byte, bMenuItem As Byte) As SCommunicationError Implements ILDPVirtualHandset.SendDirectMenuAcces
        ' ----------------------------------------------------------------------------------------
        ' - Create command
        Dim bCmd() As Byte = CType(CMD_DirectMenuAccess.Clone(), Byte())
        ' There are no range checks: any level and item byte is written to bytes 2 and 3 of a
        ' clone of CMD_DirectMenuAccess, and SendHandsetCommand's result is returned directly.
        bCmd(2) = bMenuLevel
        bCmd(3) = bMenuItem

        ' As elsewhere, byte 4 starts at zero in the template and becomes the XOR of bytes 0..3.
        For i As Int32 = 0 To (bCmd.Length - 2)
            bCmd(bCmd.Length - 1) = CByte(bCmd(bCmd.Length - 1) Xor bCmd(i))
        Next

        ' ----------------------------------------------------------------------------------------
        ' - Send command
        Return SendHandsetCommand(bCmd)
    End Function

End Class
End Namespace
