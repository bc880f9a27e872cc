' Logs events through a central logger and, when the log level calls for it, shows the user a
' three-part error dialog. Every public logLog overload builds or unpacks a clsGeneralLog-derived
' entry and funnels into the ten-argument logLog, which first loads settings once. It then fills
' in default dialog text, optionally captures a screenshot, and hands the entry plus the
' screenshot path to clsMasterLogger. Only after that does it show the dialog and, if asked, shut
' the application down. Settings, the last screenshot path and the last exception type are held in
' shared fields, so every caller in the process sees the same values.
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.Utilities.clsSettings
Imports GarroVik.Tools.Logging.clsMasterLogger
Imports System.Web.UI.WebControls

Namespace Logging
Public Class clsHandledExceptionReport

    ''' <summary>
    ''' Reassigned from GetInstance on every call of the central logLog, so it always refers to
    ''' whatever instance clsMasterLogger currently hands out.
    ''' </summary>
    Private Shared oMasterLogger As clsMasterLogger
    Private Shared oDatabase As IDB

    Private Shared _strExceptionType As String ' Set when showing an exception dialog

    '********************************************************************************************************************************************************************
    Private Const _strDefaultMore As String = "No further information is available. If the problem persists, contact (contact)."
    '********************************************************************************************************************************************************************

    Private Shared oLoggerEntry As ILog
    Private Shared oLogConfig As clsLoggerConfig
    ''' <summary>
    ''' Base name passed to clsTools.takeAndGetScreenshot; the returned full path is what gets
    ''' logged.
    ''' </summary>
    Private Const _strScreenshotName As String = "HandledException"

    ''' <summary>
    ''' True after a screenshot call returned a non-empty path, False after it returned an empty
    ''' one.
    ''' </summary>
    Private Shared _bLogToScreenshotOK As Boolean

#Region " Config load of Screenshot/Log. "

    ''' <summary>
    ''' Guards loadConfigSettings so settings are read only once per process. Until the first
    ''' central logLog call it is False, so values assigned to TakeScreenshot, DisplayDialogLevel or
    ''' TakeScreenshotLevel before then are overwritten by the configured ones.
    ''' </summary>
    Private Shared bConfigLoaded As Boolean = False
    Private Shared _bLogToScreenshot As Boolean = False

    ''' <summary>
    ''' Start at ERROR, but loadConfigSettings replaces both with the configured integer, which
    ''' defaults to 0 cast to enLogType.
    ''' </summary>
    Private Shared _enLogTypeForUI As enLogType = enLogType.ERROR
    Private Shared _enLogTypeForScreenshot As enLogType = enLogType.ERROR

#End Region ' Config load of Screenshot/Log.

    ''' <summary>
    ''' Set or cleared on every central logLog call; an empty string means no screenshot goes with
    ''' the log entry.
    ''' </summary>
    Private Shared _strScreenshotFullPath As String = ""
    Private Shared _ScreenshotImageFormat As System.Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Png

    ''' <summary>
    ''' CTOR
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Chooses which dialog button becomes the accept button; Default keeps the one chosen by the
    ''' button layout in showDialogInternal.
    ''' </summary>
    Public Enum UserErrorDefaultButtonEnum
        [Default] = 0
        Button1 = 1
        Button2 = 2
        Button3 = 3
    End Enum

    ''' <summary>
    ''' Assigns the given delegate to DatabaseDelegate; calling it with no argument assigns Nothing.
    ''' </summary>
    Public Shared Sub [AddHandler](Optional ByVal dDatabase As delegateLoggingDatabase = Nothing)
        DatabaseDelegate = dDatabase
    End Sub

    ''' <summary>
    ''' Reads the screenshot switch (default True) and the two level integers (default 0) through
    ''' the shared getConfig helpers. The integers are cast straight to enLogType with no range
    ''' check, so an out-of-range setting becomes an enum value that the comparisons in logLog still
    ''' order numerically.
    ''' </summary>
    Private Shared Sub loadConfigSettings()
        If Not bConfigLoaded Then
            ' Goes through the property setters, so these writes land in the same shared fields
            ' that callers can set directly.
            TakeScreenshot = getConfigBoolean(My.Settings, ESettingsSectionGroup.Both, "ExceptionHandler_TakeScreenshot", True, False)
            DisplayDialogLevel = CType(getConfigInteger(My.Settings, ESettingsSectionGroup.Both, "ExceptionHandler_DisplayDialogLevel", 0, False), enLogType)
            TakeScreenshotLevel = CType(getConfigInteger(My.Settings, ESettingsSectionGroup.Both, "ExceptionHandler_TakeScreenshotLogLevel", 0, False), enLogType)
            ' Set only after all three reads succeed; if a read throws, the next logLog call tries
            ' again.
            bConfigLoaded = True
        End If
    End Sub

    ''' <summary>
    ''' Log types numerically at or below this value cause a dialog in the central logLog.
    ''' </summary>
    Public Shared Property DisplayDialogLevel As enLogType
        Get
            Return _enLogTypeForUI
        End Get
        Set(value As enLogType)
            _enLogTypeForUI = value
        End Set
    End Property

    ''' <summary>
    ''' Log types numerically at or below this value cause a screenshot, provided TakeScreenshot is
    ''' True.
    ''' </summary>
    Public Shared Property TakeScreenshotLevel As enLogType
        Get
            Return _enLogTypeForScreenshot
        End Get
        Set(value As enLogType)
            _enLogTypeForScreenshot = value
        End Set
    End Property

    Public Shared Property TakeScreenshot As Boolean
        Get
            Return _bLogToScreenshot
        End Get
        Set(value As Boolean)
            _bLogToScreenshot = value
        End Set
    End Property

    ''' <summary>
    ''' Written by getExceptionScreenshot and by the central logLog; read when the entry is passed
    ''' to the master logger.
    ''' </summary>
    Public Shared Property ScreenshotFullPath As String
        Get
            Return _strScreenshotFullPath
        End Get
        Set(value As String)
            _strScreenshotFullPath = value
        End Set
    End Property

    Public Shared Property ScreenshotImageFormat As System.Drawing.Imaging.ImageFormat
        Get
            Return _ScreenshotImageFormat
        End Get
        Set(value As System.Drawing.Imaging.ImageFormat)
            _ScreenshotImageFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps a configuration problem as an ERROR/FAILURE entry titled "Configuration Error". The
    ''' same detail text also becomes the dialog headline through a clsDisplayLog. The CType back to
    ''' T is valid because the entry was created as T.
    ''' </summary>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(strConfigurationErrorDetail As String)
        Dim oLog As ILog = New T()

        oLog.init(enLogType.ERROR, enLogStatus.FAILURE, "Configuration Error", strConfigurationErrorDetail, True)
        Dim oDisplayLog As New clsDisplayLog(strConfigurationErrorDetail)

        logLog(CType(oLog, T), oDisplayLog)
    End Sub

    ''' <summary>
    ''' Used to log to Database, filename and display error to user, there is a sprinkling of perameters
    ''' so that the GI interface is not too cumbersome
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ex"></param>
    ''' <param name="type"></param>
    ''' <param name="status"></param>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(ex As System.Exception, Optional ByVal type As enLogType = enLogType.ERROR, Optional ByVal status As enLogStatus = enLogStatus.FAILURE)
        ' Builds an entry from the exception alone and passes empty headline, impact and action
        ' texts with no exception object. The central logLog therefore shows a generic "Display
        ' log message of type ..." headline with the entry's message and details, not the
        ' exception dialog text.
        Dim oLog As ILog = New T()

        ' The final True is passed through to every init overload used in this class; its meaning
        ' lies in ILog.
        oLog.init(ex, type, status, True)
        logLog(CType(oLog, T), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Used to log to Database, filename and display error to user, there is a sprinkling of perameters
    ''' so that the GI interface is not too cumbersome
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ex"></param>
    ''' <param name="type"></param>
    ''' <param name="status"></param>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(ex As System.Exception, message As String, Optional ByVal type As enLogType = enLogType.ERROR, Optional ByVal status As enLogStatus = enLogStatus.FAILURE)
        Dim oLog As ILog = New T()

        ' Same route as the exception-only overload, but init also receives the caller's message
        ' alongside the exception.
        oLog.init(type, status, message, ex, True)
        logLog(CType(oLog, T), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Used to log to Database, filename and display error to user, there is a sprinkling of perameters
    ''' so that the GI interface is not too cumbersome
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(ByVal app As String, type As enLogType, status As enLogStatus, message As String, details As String)
        Dim oLog As ILog = New T()

        ' The app name is handed only to init; the dialog text is still built from the entry's
        ' message and details.
        oLog.init(app, type, status, message, details, True)
        logLog(CType(oLog, T), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Overload for situation when you do not have details of an exception, but you have a program disjoint. EG, file missing.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="type"></param>
    ''' <param name="status"></param>
    ''' <param name="message"></param>
    ''' <param name="details"></param>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(type As enLogType, status As enLogStatus, message As String, details As String)
        ' For failures with no exception object, such as a missing file; message and details feed
        ' the generic dialog text.
        Dim oLog As ILog = New T()

        oLog.init(type, status, message, details, True)
        logLog(CType(oLog, T), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Database add, file add and display dialog to user if required.
    ''' OVERRIDES IN SO FAR AS OVERRIDEDISPLAYDIALOGLEVEL IS PASSED AS TRUE
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="oLog"></param>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(ByVal oLog As T, ByVal oDisplayLog As clsDisplayLog)
        ' Unpacks a clsDisplayLog into the central overload. The title is passed as an empty
        ' string, so dialogs raised this way have a blank caption rather than the default title.
        logLog(oLog, oDisplayLog.WhatHappend, oDisplayLog.HowUserAffected, oDisplayLog.WhatUserCanDo, "", oDisplayLog.ExceptionObject,
               oDisplayLog.OverrideDisplayDialogLevel, oDisplayLog.ExitAppOnERROR, oDisplayLog.Buttons, oDisplayLog.Icon, oDisplayLog.MoreDetails)
    End Sub

    ''' <summary>
    ''' Database add, file add and display dialog to user if required.
    ''' OVERRIDES IN SO FAR AS OVERRIDEDISPLAYDIALOGLEVEL IS PASSED AS TRUE
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="oLog"></param>
    ''' <remarks></remarks>
    Public Shared Sub logLog(Of T As {clsGeneralLog, New})(ByVal oLog As T,
                                Optional ByVal strWhatHappened As String = "",
                                Optional ByVal strHowUserAffected As String = "",
                                Optional ByVal strWhatUserCanDo As String = "",
                                Optional ByVal strTitle As String = "ConfigTool has encountered a problem",
                                Optional ByVal oException As System.Exception = Nothing,
                                Optional ByVal bOverrideDisplayDialogLevel As Boolean = False,
                                Optional ByVal bExitAppOnERROR As Boolean = False,
                                Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK,
                                Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Exclamation,
                                Optional ByVal strMoreDetails As String = "")

        ' Must run before the level checks below, otherwise the first call would compare against
        ' the built-in ERROR defaults instead of the configured levels.
        loadConfigSettings()

        ' Override what the user needs to do
        If bExitAppOnERROR Then
            ' Prepended even when no dialog is shown, but the text is only used by a dialog.
            strHowUserAffected = "When you click OK, the application will close." & vbLf & vbLf & strHowUserAffected
        End If

        ' Only display to user if the log level is less than or equal to the DisplayDialogLevel (less = lower = more important enum for enLogType)
        If oLog.LogType <= DisplayDialogLevel Or bOverrideDisplayDialogLevel Then
            ' No standard messages exist for generic log messages
            If strWhatHappened = "" Then
                ' With no caller headline, the text is built from the type name, e.g. a WARNING
                ' entry gives "Display log message of type WARNING". The next line then replaces
                ' any caller-supplied strMoreDetails with the entry's message and details.
                strWhatHappened = "Display log message of type " & oLog.LogType.ToString
                strMoreDetails = oLog.Message & vbCrLf & vbCrLf & oLog.Details
            End If
            ' These defaults apply only when a dialog is due; otherwise the empty strings are left
            ' as they are.
            If strHowUserAffected = "" Then strHowUserAffected = "No further information available"
            If strWhatUserCanDo = "" Then strWhatUserCanDo = "No further information available"
        End If

        ' Only take the screenshot if it is required (and enabled)
        If TakeScreenshot And oLog.LogType <= TakeScreenshotLevel Then
            ' Runs before the master logger call so the new path is recorded with this entry.
            getExceptionScreenshot()
        Else
            ' Cleared so a path left over from an earlier call is not attached to this entry.
            ScreenshotFullPath = ""
        End If

        ' Do master logging internally.
        oMasterLogger = GetInstance
        ' Logging happens whether or not a dialog follows, and it happens before the dialog so the
        ' entry is written even if the user never closes it.
        oMasterLogger.logLog(Of clsGeneralLog)(oLog, ScreenshotFullPath)

        ' Same test as above, repeated because the dialog must come after logging.
        If oLog.LogType <= DisplayDialogLevel Or bOverrideDisplayDialogLevel Then
            If (strWhatHappened = "") = False Then
                Dim iconToUse As MessageBoxIcon = Icon
                ' The Icon argument is used unless it is MessageBoxIcon.None; then the icon comes
                ' from the log type. A type not listed leaves iconToUse as
                ' MessageBoxIcon.None (0), which showDialogInternal shows with the error image.
                If Icon = MessageBoxIcon.None Then
                    Select Case oLog.LogType
                        Case enLogType.ERROR
                            iconToUse = MessageBoxIcon.Error
                        Case enLogType.DEBUG
                            iconToUse = MessageBoxIcon.Question
                        Case enLogType.WARNING
                            iconToUse = MessageBoxIcon.Exclamation
                        Case enLogType.INFORMATION
                            iconToUse = MessageBoxIcon.Information
                    End Select
                End If
                ' With an exception, the More box gets the formatted exception text and its type
                ' name is recorded; otherwise the More box gets the plain details string.
                If Not oException Is Nothing Then
                    showDialog(strWhatHappened, strHowUserAffected, strWhatUserCanDo, oException, strTitle, Buttons, iconToUse)
                Else
                    ' strMoreDetails can still be empty here when the caller supplied a headline
                    ' but no details.
                    If strMoreDetails = "" Then strMoreDetails = "No further information available"
                    showDialog(strWhatHappened, strHowUserAffected, strWhatUserCanDo, strMoreDetails, strTitle, Buttons, iconToUse)
                End If

                If bExitAppOnERROR Then
                    ' Runs after the modal dialog returns, whichever button was pressed;
                    ' Application.Exit then closes the message loops.
                    clsTools.killApp()
                    System.Windows.Forms.Application.Exit()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Display the Default Exception Dialog with the specified error messages.
    ''' </summary>
    ''' <param name="strWhatHappened"></param>
    ''' <param name="strHowUserAffected"></param>
    ''' <param name="strWhatUserCanDo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function showDialog(ByVal strWhatHappened As String, ByVal strHowUserAffected As String, ByVal strWhatUserCanDo As String) As DialogResult
        ' Shows an OK dialog with an empty More box and an empty caption.
        Return showDialogInternal(strWhatHappened, strHowUserAffected, strWhatUserCanDo, "", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, UserErrorDefaultButtonEnum.Default)
    End Function

    ''' <summary>
    ''' Display the Default Exception Dialog with the specified error messages.
    ''' </summary>
    ''' <param name="strWhatHappened"></param>
    ''' <param name="strHowUserAffected"></param>
    ''' <param name="strWhatUserCanDo"></param>
    ''' <param name="objException"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function showDialog(ByVal strWhatHappened As String, ByVal strHowUserAffected As String, ByVal strWhatUserCanDo As String, ByVal objException As Exception, Optional ByVal strTitle As String = "ConfigTool has encountered a problem", Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Exclamation, Optional ByVal DefaultButton As UserErrorDefaultButtonEnum = UserErrorDefaultButtonEnum.Default) As DialogResult
        ' objException must not be Nothing, because GetType on Nothing raises
        ' NullReferenceException before any dialog appears.
        _strExceptionType = objException.GetType().FullName

        Return showDialogInternal(strWhatHappened, strHowUserAffected, strWhatUserCanDo, doExceptionToMore(objException), strTitle, Buttons, Icon, DefaultButton)
    End Function

    ''' <summary>
    ''' Display the Default Exception Dialog with the specified error messages.
    ''' </summary>
    ''' <param name="strWhatHappened"></param>
    ''' <param name="strHowUserAffected"></param>
    ''' <param name="strWhatUserCanDo"></param>
    ''' <param name="strMoreDetails"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function showDialog(ByVal strWhatHappened As String, ByVal strHowUserAffected As String, ByVal strWhatUserCanDo As String, ByVal strMoreDetails As String, Optional ByVal strTitle As String = "ConfigTool has encountered a problem", Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Exclamation, Optional ByVal DefaultButton As UserErrorDefaultButtonEnum = UserErrorDefaultButtonEnum.Default) As DialogResult
        ' Passes straight through; the caller's details go into the More box as given.
        Return showDialogInternal(strWhatHappened, strHowUserAffected, strWhatUserCanDo, strMoreDetails, strTitle, Buttons, Icon, DefaultButton)
    End Function

    ''' <summary>
    ''' Builds a new ExceptionDialog on each call, sets its texts, button layout, icon and default
    ''' button, then shows it modally and disposes of it.
    ''' </summary>
    Private Shared Function showDialogInternal(ByVal strWhatHappened As String, ByVal strHowUserAffected As String, ByVal strWhatUserCanDo As String, ByVal strMoreDetails As String, ByVal strTitle As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByVal DefaultButton As UserErrorDefaultButtonEnum) As DialogResult
        Dim objUserError As ExceptionDialog = New ExceptionDialog()

        objUserError.Text = strTitle
        With objUserError
            .ErrorBox.Text = strWhatHappened
            .ScopeBox.Text = strHowUserAffected
            .ActionBox.Text = strWhatUserCanDo
            .txtMore.Text = strMoreDetails
            ' btn3 always carries the last choice (OK, Cancel, Ignore or No) and unused buttons
            ' are hidden. A MessageBoxButtons value not listed here keeps the designer's button
            ' setup.
            Select Case Buttons
                Case MessageBoxButtons.AbortRetryIgnore
                    .btn1.Text = "&Abort"
                    .btn2.Text = "&Retry"
                    .btn3.Text = "&Ignore"
                    .AcceptButton = objUserError.btn2
                    .CancelButton = objUserError.btn3
                Case MessageBoxButtons.OK
                    .btn3.Text = "OK"
                    .btn2.Visible = False
                    .btn1.Visible = False
                    .AcceptButton = objUserError.btn3
                Case MessageBoxButtons.OKCancel
                    .btn3.Text = "Cancel"
                    .btn2.Text = "OK"
                    .btn1.Visible = False
                    .AcceptButton = objUserError.btn2
                    .CancelButton = objUserError.btn3
                Case MessageBoxButtons.RetryCancel
                    .btn3.Text = "Cancel"
                    .btn2.Text = "&Retry"
                    .btn1.Visible = False
                    .AcceptButton = objUserError.btn2
                    .CancelButton = objUserError.btn3
                ' No accept or cancel button is set for Yes/No, so Enter and Esc trigger no dialog
                ' button unless DefaultButton picks one below.
                Case MessageBoxButtons.YesNo
                    .btn3.Text = "&No"
                    .btn2.Text = "&Yes"
                    .btn1.Visible = False
                ' All three buttons stay visible, and only Cancel is wired to Esc.
                Case MessageBoxButtons.YesNoCancel
                    .btn3.Text = "Cancel"
                    .btn2.Text = "&No"
                    .btn1.Text = "&Yes"
                    .CancelButton = objUserError.btn3
            End Select
        End With

        ' MessageBoxIcon.Exclamation has the same value as Warning, and Error the same as Hand and
        ' Stop, so those aliases land in the matching cases below. Anything else, including None,
        ' gets the error image.
        Select Case Icon
            Case MessageBoxIcon.Error
                objUserError.PictureBox1.Image = SystemIcons.Error.ToBitmap()
            Case MessageBoxIcon.Warning
                objUserError.PictureBox1.Image = SystemIcons.Exclamation.ToBitmap()
            Case MessageBoxIcon.Information
                objUserError.PictureBox1.Image = SystemIcons.Information.ToBitmap()
            Case MessageBoxIcon.Question
                objUserError.PictureBox1.Image = SystemIcons.Question.ToBitmap()
            Case Else
                objUserError.PictureBox1.Image = SystemIcons.Error.ToBitmap()
        End Select

        ' Runs after the button layout, so a non-default choice overrides the accept button set
        ' above; TabIndex 0 puts that button at the front of the tab order.
        Select Case DefaultButton
            Case UserErrorDefaultButtonEnum.Button1
                objUserError.AcceptButton = objUserError.btn1
                objUserError.btn1.TabIndex = 0
            Case UserErrorDefaultButtonEnum.Button2
                objUserError.AcceptButton = objUserError.btn2
                objUserError.btn2.TabIndex = 0
            Case UserErrorDefaultButtonEnum.Button3
                objUserError.AcceptButton = objUserError.btn3
                objUserError.btn3.TabIndex = 0
        End Select

        Dim result As DialogResult
        Try
            ' Blocks until the dialog closes. The Finally disposes of the bitmap made by ToBitmap
            ' and the form, even if ShowDialog throws.
            result = objUserError.ShowDialog()
        Finally
            If objUserError.PictureBox1.Image IsNot Nothing Then objUserError.PictureBox1.Image.Dispose()
            objUserError.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' An empty path from takeAndGetScreenshot counts as failure; in that case the path is cleared
    ''' and the OK flag is set to False.
    ''' </summary>
    Private Shared Sub getExceptionScreenshot()
        Dim fullpath As String = ""
        fullpath = clsTools.takeAndGetScreenshot(_strScreenshotName)

        If fullpath <> "" Then
            ScreenshotFullPath = fullpath
            _bLogToScreenshotOK = True
        Else
            ScreenshotFullPath = ""
            _bLogToScreenshotOK = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the caller's text unchanged when it is non-empty. Otherwise it builds the default
    ''' notice followed by a blank line, a header, a "---" rule and the basic system information
    ''' from clsUnhandledExceptionReport.
    ''' </summary>
    Private Shared Function getDefaultMore(ByVal strMoreDetails As String) As String
        Dim ret As String

        If strMoreDetails = "" Then
            Dim sb As New System.Text.StringBuilder()
            sb.Append(_strDefaultMore)
            sb.Append(System.Environment.NewLine)
            sb.Append(System.Environment.NewLine)
            sb.Append("Basic technical information follows: " & System.Environment.NewLine)
            sb.Append("---" & System.Environment.NewLine)
            sb.Append(clsUnhandledExceptionReport.getSysInfoString(True))

            ret = sb.ToString()
        Else
            ret = strMoreDetails
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Prefixes a header and a "---" rule to the exception text formatted by
    ''' clsUnhandledExceptionReport; the result fills the dialog's More box.
    ''' </summary>
    Private Shared Function doExceptionToMore(ByVal objException As System.Exception) As String
        Dim sb As New System.Text.StringBuilder()

        sb.Append("Detailed technical information follows: " & System.Environment.NewLine)
        sb.Append("---" & System.Environment.NewLine)

        sb.Append(clsUnhandledExceptionReport.getExceptionString(objException))

        Return sb.ToString()
    End Function

End Class
End Namespace
