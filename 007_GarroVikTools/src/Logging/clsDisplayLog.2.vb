' Holds the content and options for a message dialog shown to the user: up to four text parts, an
' optional exception, a dialog-level override flag, a flag to exit the application after an error,
' and the MessageBox buttons and icon. The constructors only fill these fields, and the properties
' read and write them directly; nothing is displayed here. Only the single-string constructor sets
' more details, so the other constructors leave it as an empty string.
Namespace Logging
Public Class clsDisplayLog

    ''' <summary>
    ''' Text parts start as empty strings, so a property read returns Nothing only if Nothing was
    ''' passed to a constructor or setter.
    ''' </summary>
    Private _strWhatHappened As String = ""
    Private _strHowUserAffected As String = ""
    Private _strWhatUserCanDo As String = ""
    Private _strMoreDetails As String = ""

    Private _bOverrideDisplayDialogLevel As Boolean = False
    Private _objException As Exception = Nothing
    Private _bExitAppOnERROR As Boolean = False

    ''' <summary>
    ''' Defaults are OK and Exclamation. The single-string constructor switches the icon to Error,
    ''' and the eight-parameter constructor takes both values from its caller.
    ''' </summary>
    Private _oButtons As MessageBoxButtons = MessageBoxButtons.OK
    Private _oIcon As MessageBoxIcon = MessageBoxIcon.Exclamation

    ''' <summary>
    ''' Preset for a configuration error: fixed what-happened and what-user-can-do texts, the
    ''' caller's text as more details, the override and exit flags both on, and an Error icon;
    ''' how-user-affected stays empty.
    ''' </summary>
    Public Sub New(strMoreDetails As String)
        _strWhatHappened = "There is a general configuration error within your configuration files"
        _strMoreDetails = strMoreDetails
        _strWhatUserCanDo = "Please restart application and try again"

        _objException = Nothing
        _bOverrideDisplayDialogLevel = True
        _bExitAppOnERROR = True

        _oButtons = MessageBoxButtons.OK
        _oIcon = MessageBoxIcon.Error

    End Sub

    ''' <summary>
    ''' Plain message with no exception and both the override and exit flags off, shown with an OK
    ''' button and an Exclamation icon.
    ''' </summary>
    Public Sub New(strWhatHappened As String, _
                    strHowUserAffected As String, _
                    strWhatUserCanDo As String)
        _strWhatHappened = strWhatHappened
        _strHowUserAffected = strHowUserAffected
        _strWhatUserCanDo = strWhatUserCanDo

        _objException = Nothing
        _bOverrideDisplayDialogLevel = False
        _bExitAppOnERROR = False

        _oButtons = MessageBoxButtons.OK
        _oIcon = MessageBoxIcon.Exclamation

    End Sub

    ''' <summary>
    ''' Same as the three-text constructor, except the caller decides whether the application exits
    ''' after an error.
    ''' </summary>
    Public Sub New(strWhatHappened As String, _
                    strHowUserAffected As String, _
                    strWhatUserCanDo As String, _
                    bExitAppOnERROR As Boolean)
        _strWhatHappened = strWhatHappened
        _strHowUserAffected = strHowUserAffected
        _strWhatUserCanDo = strWhatUserCanDo

        _objException = Nothing
        _bOverrideDisplayDialogLevel = False
        _bExitAppOnERROR = bExitAppOnERROR

        _oButtons = MessageBoxButtons.OK
        _oIcon = MessageBoxIcon.Exclamation

    End Sub

    ''' <summary>
    ''' Takes the full set of texts, the exception and both flags; buttons and icon still fall back
    ''' to OK and Exclamation.
    ''' </summary>
    Public Sub New(strWhatHappened As String, _
                    strHowUserAffected As String, _
                    strWhatUserCanDo As String, _
                    objException As Exception, _
                    bOverrideDisplayDialogLevel As Boolean, _
                    bExitAppOnERROR As Boolean)
        _strWhatHappened = strWhatHappened
        _strHowUserAffected = strHowUserAffected
        _strWhatUserCanDo = strWhatUserCanDo

        _objException = objException
        _bOverrideDisplayDialogLevel = bOverrideDisplayDialogLevel
        _bExitAppOnERROR = bExitAppOnERROR

        _oButtons = MessageBoxButtons.OK
        _oIcon = MessageBoxIcon.Exclamation

    End Sub

    ''' <summary>
    ''' The only constructor that lets the caller choose buttons and icon.
    ''' </summary>
    Public Sub New(strWhatHappened As String, _
                   strHowUserAffected As String, _
                   strWhatUserCanDo As String, _
                   objException As Exception, _
                   bOverrideDisplayDialogLevel As Boolean, _
                   bExitAppOnERROR As Boolean,
                   oButtons As MessageBoxButtons,
                   oIcon As MessageBoxIcon)
        _strWhatHappened = strWhatHappened
        _strHowUserAffected = strHowUserAffected
        _strWhatUserCanDo = strWhatUserCanDo

        _objException = objException
        _bOverrideDisplayDialogLevel = bOverrideDisplayDialogLevel
        _bExitAppOnERROR = bExitAppOnERROR

        _oButtons = oButtons
        _oIcon = oIcon

    End Sub

    ''' <summary>
    ''' These properties are direct accessors with no validation, so a later assignment silently
    ''' replaces any value a constructor preset.
    ''' </summary>
    Public Property WhatHappend() As String
        Get
            Return Me._strWhatHappened
        End Get
        Set(ByVal Value As String)
            Me._strWhatHappened = Value
        End Set
    End Property

    Public Property HowUserAffected() As String
        Get
            Return Me._strHowUserAffected
        End Get
        Set(ByVal Value As String)
            Me._strHowUserAffected = Value
        End Set
    End Property

    Public Property WhatUserCanDo() As String
        Get
            Return Me._strWhatUserCanDo
        End Get
        Set(ByVal Value As String)
            Me._strWhatUserCanDo = Value
        End Set
    End Property

    Public Property MoreDetails() As String
        Get
            Return Me._strMoreDetails
        End Get
        Set(ByVal Value As String)
            Me._strMoreDetails = Value
        End Set
    End Property

    Public Property OverrideDisplayDialogLevel() As Boolean
        Get
            Return Me._bOverrideDisplayDialogLevel
        End Get
        Set(ByVal Value As Boolean)
            Me._bOverrideDisplayDialogLevel = Value
        End Set
    End Property

    Public Property ExceptionObject() As Exception
        Get
            Return Me._objException
        End Get
        Set(ByVal Value As Exception)
            Me._objException = Value
        End Set
    End Property

    Public Property ExitAppOnERROR() As Boolean
        Get
            Return Me._bExitAppOnERROR
        End Get
        Set(ByVal Value As Boolean)
            Me._bExitAppOnERROR = Value
        End Set
    End Property

    Public Property Buttons() As MessageBoxButtons
        Get
            Return Me._oButtons
        End Get
        Set(ByVal Value As MessageBoxButtons)
            Me._oButtons = Value
        End Set
    End Property

    Public Property Icon() As MessageBoxIcon
        Get
            Return Me._oIcon
        End Get
        Set(ByVal Value As MessageBoxIcon)
            Me._oIcon = Value
        End Set
    End Property

End Class
End Namespace
