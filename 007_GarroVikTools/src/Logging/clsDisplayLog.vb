Namespace Logging

''' <summary>
''' Holds the text and MessageBox settings for a message shown to the user. It does not show
''' anything itself.
''' </summary>
Public Class clsDisplayLog
	
#Region " MEMBER VARIABLES "
	''' <summary>
	''' Short description of what happened
	''' </summary>
	''' <remarks></remarks>
	Private _strWhatHappened As String = ""

	''' <summary>
	''' How does this affect the user
	''' </summary>
	''' <remarks></remarks>
	Private _strHowUserAffected As String = ""

	''' <summary>
	''' What can the user now do based on message/exception
	''' </summary>
	''' <remarks></remarks>
	Private _strWhatUserCanDo As String = ""
	
	''' <summary>
	''' More details on the problem (show this if available)
	''' </summary>
	Private _strMoreDetails As String = ""

	''' <summary>
	''' Show this dialog regardless of the DISPLAY_DIALOG level configuration
	''' </summary>
	''' <remarks></remarks>
	Private _bOverrideDisplayDialogLevel As Boolean = False

	''' <summary>
	''' Any exception that might have occured
	''' </summary>
	''' <remarks></remarks>
	Private _objException As Exception = Nothing

	''' <summary>
	''' Exit the app if this message is called as a RESULT.ERROR
	''' </summary>
	''' <remarks></remarks>
	Private _bExitAppOnERROR As Boolean = False
	
	''' <summary>
	''' Buttons to show.
	''' </summary>
	''' <remarks></remarks>
	Private _oButtons As MessageBoxButtons = MessageBoxButtons.OK
	
	''' <summary>
	''' Icon to show.
	''' </summary>
	''' <remarks></remarks>
	Private _oIcon As MessageBoxIcon = MessageBoxIcon.Warning
#End Region

#Region " CONSTRUCTORS "	
	'' <summary>
	'' Constructor for generic erro message(e.g. configuration failures) which exits the app
	'' </summary>
	'' <param name="strMoreDetails"></param>
	'' <remarks></remarks>
	Public Sub New(strMoreDetails As String)
		' This constructor always forces the dialog and exits the app, and it uses an Error icon.
		' HowUserAffected stays "".
		me._strWhatHappened = "There is a general configuration error within your configuration files"
		' Only this constructor sets MoreDetails. The other constructors leave it "" unless the
		' property is set later.
		me._strMoreDetails = strMoreDetails
		me._strWhatUserCanDo = "Please restart application and try again"
		me._objException = Nothing
		me._bOverrideDisplayDialogLevel = True
		me._bExitAppOnERROR = True
		me._oButtons = MessageBoxButtons.OK
		me._oIcon = MessageBoxIcon.Error
	End Sub

	'' <summary>
	'' New contsructor
	'' </summary>
	'' <param name="strWhatHappened">What happened</param>
	'' <param name="strHowUserAffected">How the user is affected by this message</param>
	'' <param name="strWhatUserCanDo">What the user can now do based on info of what happened and how the user is affected</param>
	'' <remarks></remarks>
	Public Sub New( _
		strWhatHappened As String, _
		strHowUserAffected As String, _
		strWhatUserCanDo As String)
		
		' Creates a message with no exception, no display override and no exit.
		Me.New(strWhatHappened, strHowUserAffected, strWhatUserCanDo, Nothing, False, False)
	End Sub
	
	'' <summary>
	'' New contsructor
	'' </summary>
	'' <param name="strWhatHappened">What happened</param>
	'' <param name="strHowUserAffected">How the user is affected by this message</param>
	'' <param name="strWhatUserCanDo">What the user can now do based on info of what happened and how the user is affected</param>
	'' <remarks></remarks>
	Public Sub New( _
		strWhatHappened As String, _
		strHowUserAffected As String, _
		strWhatUserCanDo As String, _
		bExitAppOnERROR As Boolean)
		
		' Same as above, but the caller decides whether the app exits.
		Me.New(strWhatHappened, strHowUserAffected, strWhatUserCanDo, Nothing, False, bExitAppOnERROR)
	End Sub
	
	'' <summary>
	'' New contsructor
	'' </summary>
	'' <param name="strWhatHappened">What happened</param>
	'' <param name="strHowUserAffected">How the user is affected by this message</param>
	'' <param name="strWhatUserCanDo">What the user can now do based on info of what happened and how the user is affected</param>
	'' <param name="_bExitAppOnERROR">Quit the system</param>
	'' <param name="Ex">The exception (if any)</param>
	'' <remarks></remarks>
	Public Sub New( _
		strWhatHappened As String, _
		strHowUserAffected As String, _
		strWhatUserCanDo As String, _
		objException As Exception, _
		bOverrideDisplayDialogLevel As Boolean, _
		bExitAppOnERROR As Boolean)
		
		' Uses an OK button and a Warning icon by default.
		Me.New(strWhatHappened, strHowUserAffected, strWhatUserCanDo, objException, bOverrideDisplayDialogLevel, bExitAppOnERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
	End Sub
	
	'' <summary>
	'' New contsructor
	'' </summary>
	'' <param name="strWhatHappened">What happened</param>
	'' <param name="strHowUserAffected">How the user is affected by this message</param>
	'' <param name="strWhatUserCanDo">What the user can now do based on info of what happened and how the user is affected</param>
	'' <param name="_bExitAppOnERROR">Quit the system</param>
	'' <param name="Ex">The exception (if any)</param>
	'' <param name="oButtons">The buttons to show.</param>
	'' <param name="oIcon">The icon to show.</param>
	'' <remarks></remarks>
	Public Sub New( _
		strWhatHappened As String, _
		strHowUserAffected As String, _
		strWhatUserCanDo As String, _
		objException As Exception, _
		bOverrideDisplayDialogLevel As Boolean, _
		bExitAppOnERROR As Boolean, _
		oButtons As MessageBoxButtons, _
		oIcon As MessageBoxIcon)
		
		' All multi-argument constructors end here. Arguments are stored as given, so passing
		' Nothing replaces the "" defaults.
		Me._strWhatHappened = strWhatHappened
		Me._strHowUserAffected = strHowUserAffected
		Me._strWhatUserCanDo = strWhatUserCanDo
		Me._objException = objException
		Me._bOverrideDisplayDialogLevel = bOverrideDisplayDialogLevel
		Me._bExitAppOnERROR = bExitAppOnERROR
		Me._oButtons = oButtons
		Me._oIcon = oIcon
	End Sub
#End Region

#Region " PROPERTIES "
	Public Property WhatHappend() As String
		Get
			Return _strWhatHappened
		End Get
		Set(value As String)
			_strWhatHappened = value
		End Set
	End Property
	
	Public Property HowUserAffected() As String
		Get
			Return _strHowUserAffected
		End Get
		Set(value As String)
			_strHowUserAffected = value
		End Set
	End Property
	
	Public Property WhatUserCanDo() As String
		Get
			Return _strWhatUserCanDo
		End Get
		Set(value As String)
			_strWhatUserCanDo = value
		End Set
	End Property
	
	Public Property MoreDetails() As String
		Get
			Return _strMoreDetails
		End Get
		Set(value As String)
			_strMoreDetails = value
		End Set
	End Property
	
	Public Property OverrideDisplayDialogLevel() As Boolean
		Get
			Return _bOverrideDisplayDialogLevel
		End Get
		Set(value As Boolean)
			_bOverrideDisplayDialogLevel = value
		End Set
	End Property
	
	''' <summary>
	''' Only the six- and eight-argument constructors can set this. Otherwise it stays Nothing until
	''' assigned here.
	''' </summary>
	Public Property ExceptionObject() As Exception
		Get
			Return _objException
		End Get
		Set(value As Exception)
			_objException = value
		End Set
	End Property
	
	Public Property ExitAppOnERROR() As Boolean
		Get
			Return _bExitAppOnERROR
		End Get
		Set(value As Boolean)
			_bExitAppOnERROR = value
		End Set
	End Property
	
	Public Property Buttons() As MessageBoxButtons
		Get
			Return _oButtons
		End Get
		Set(value As MessageBoxButtons)
			_oButtons = value
		End Set
	End Property
	
	Public Property Icon() As MessageBoxIcon
		Get
			Return _oIcon
		End Get
		Set(value As MessageBoxIcon)
			_oIcon = value
		End Set
	End Property
#End Region
	
End Class

End Namespace
