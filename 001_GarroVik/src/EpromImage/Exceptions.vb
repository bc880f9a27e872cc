' Declares four exception types for the EpromImage namespace and the enumerations used by CommHigh
' for connection state, port detection, connected device types, display state and sound choice.
' Each exception type only stores what its constructor receives: a message, and optionally an
' inner exception or the class and method names where the error arose. The enumerations fix the
' numeric values of their members, and several of them reserve 0 for a neutral or default state.
Namespace EpromImage
   ' Eigene Exception
   Public Class exEpromSizeException : Inherits System.Exception

      ''' <summary>
      ''' Each constructor fills only the fields its own parameters cover, so the others keep
      ''' Nothing or String.Empty.
      ''' </summary>
      Private _exMessage As String
      Private _innerException As Exception
		Private _strClass As String = String.Empty
		Private _strMethod As String = String.Empty

		' Constructors
		Sub New(ByVal strMessage As String)
			Me._exMessage = strMessage
		End Sub

      ''' <summary>
      ''' exInnerException is passed ByRef but is only read and stored here, so the caller's
      ''' variable is left unchanged.
      ''' </summary>
      Sub New(ByVal strMessage As String, ByRef exInnerException As Exception)
         Me._exMessage = strMessage
         Me._innerException = exInnerException
      End Sub

		''' <summary>
		''' This overload records the class and method where the error arose, and the inner
		''' exception stays Nothing.
		''' </summary>
		Sub New(ByVal strMessage As String, ByVal strClass As String, _
						ByVal strMethod As String)
			Me._exMessage = strMessage
			Me._strClass = strClass
			Me._strMethod = strMethod
		End Sub

	End Class

End Namespace

Namespace EpromImage
   ''' <summary>
   ''' A firmware parameter definition that the image helpers cannot lay out (missing generic
   ''' parameter, container size below 1, wrong child field type). Fields and constructors match
   ''' exEpromSizeException.
   ''' </summary>
   Public Class exConfigurationException : Inherits System.Exception
      Private _exMessage As String
      Private _strClass As String = String.Empty
      Private _strMethod As String = String.Empty

      Sub New(ByVal strMessage As String)
         ' Passing strMessage to the base constructor makes Exception.Message return this text, in
         ' addition to the copy kept in _exMessage.
         MyBase.New(strMessage)
         Me._exMessage = strMessage
      End Sub

      Sub New(ByVal strMessage As String, ByVal strClass As String, ByVal strMethod As String)
         MyBase.New(strMessage)
         Me._exMessage = strMessage
         Me._strClass = strClass
         Me._strMethod = strMethod
      End Sub
   End Class
End Namespace

Namespace EpromImage
   ''' <summary>
   ''' Uses the same fields and the same three constructor overloads as exEpromSizeException, each
   ''' storing its arguments in the private fields.
   ''' </summary>
   Public Class exParameterdetailNotFoundException : Inherits System.Exception
      Private _exMessage As String
      Private _innerException As Exception
      Private _strClass As String = String.Empty
      Private _strMethod As String = String.Empty

      ' Constructors
      Sub New(ByVal strMessage As String)
         Me._exMessage = strMessage
      End Sub

      Sub New(ByVal strMessage As String, ByRef exInnerException As Exception)
         Me._exMessage = strMessage
         Me._innerException = exInnerException
      End Sub

      Sub New(ByVal strMessage As String, ByVal strClass As String, _
              ByVal strMethod As String)
         Me._exMessage = strMessage
         Me._strClass = strClass
         Me._strMethod = strMethod
      End Sub

   End Class

End Namespace

Namespace EpromImage
   ''' <summary>
   ''' Uses the same fields and constructor pattern as the other EpromImage exceptions above.
   ''' </summary>
   Public Class exValueIsNotFittingBitcountException : Inherits System.Exception
      Private _exMessage As String
      Private _innerException As Exception
      Private _strClass As String = String.Empty
      Private _strMethod As String = String.Empty

      ' Constructors
      Sub New(ByVal strMessage As String)
         Me._exMessage = strMessage
      End Sub

      Sub New(ByVal strMessage As String, ByRef exInnerException As Exception)
         Me._exMessage = strMessage
         Me._innerException = exInnerException
      End Sub

      Sub New(ByVal strMessage As String, ByVal strClass As String, _
              ByVal strMethod As String)
         Me._exMessage = strMessage
         Me._strClass = strClass
         Me._strMethod = strMethod
      End Sub

   End Class

End Namespace


Namespace CommHigh

#Region "ENUMERATION: enConnectionState ======================================================================="
	''' <summary>
	''' The members take the implicit values 0 to 2, so a variable of this type that was never
	''' assigned reads GotoDisconnect.
	''' </summary>
	Public Enum enConnectionState
      GotoDisconnect
      Disconnected
      Check4Alive
	End Enum
   ''' <summary>
   ''' Numbering starts at 1, so the default value 0 matches no detection method.
   ''' </summary>
   Public Enum enPortDetectionMethod
      WMI_PnPEntity = 1
      WMI_SerialPort = 2
      SerialPort_PortNames = 3
   End Enum
#End Region

#Region "ENUMERATIONS: Enumerations for the communication control and both connected devices (CB and CTT-TD)"
   ''' <summary>
   ''' NONE is 0, so a freshly declared variable means that no device type is set.
   ''' </summary>
   Public Enum enDeviceConnectionType
      NONE = 0
      BOOTLOADER = 1
      TESTDEVICE = 2
      CONTROLBOX = 3
      DONGLE = 4
   End Enum

   Public Enum enDeviceConnectionDisplayType
      NONE = 0
      BOOTLOADER = 1
      FIRMWARE = 2
      ''' <summary>
      ''' Values from 101 upward mark combinations of connected devices and are kept apart from the
      ''' single-state values 0 to 2.
      ''' </summary>
      MIXED_FW_REVISION_CONNECTED = 101
      MIXED_DEVICE_TYPE_CONNECTED = 102
      MIXED_FW_BL_CONNECTED = 103
   End Enum
#End Region

#Region "ENUMERATIONS: Enumerations for sound selection and the sounds"
   ''' <summary>
   ''' DISABLED is 0, so sound is off by default.
   ''' </summary>
   Public Enum enSoundSelection
      DISABLED = 0
      LOGICDRIVE = 1
      ANY_DEVICE = 2
   End Enum

   ''' <summary>
   ''' Values 1 to 9 give three variants each of success, error and attention; 10 and 11 are console
   ''' beeps and 12 to 16 are system sounds, and no member has the value 0.
   ''' </summary>
   Public Enum enSoundVariant
      Success1 = 1
      Success2 = 2
      Success3 = 3
      Error1 = 4
      Error2 = 5
      Error3 = 6
      Attention1 = 7
      Attention2 = 8
      Attention3 = 9
      Console_Beep = 10
      Console_Beep2 = 11
      SystemSound_Beep = 12
      SystemSound_Asterics = 13
      SystemSound_Exclamation = 14
      SystemSound_Hand = 15
      SystemSound_Question = 16
   End Enum
#End Region

End Namespace
