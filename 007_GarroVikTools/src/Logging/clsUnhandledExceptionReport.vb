' Installs process-wide handlers for unhandled exceptions and turns each exception into a report.
' The report holds a detailed text (system facts, the inner-exception chain, an enhanced stack
' trace) and an optional desktop screenshot, and it is logged through clsMasterLogger. Afterwards
' the user may see a dialog or console message, and the application may be terminated. AddHandler
' must be called first: it loads the settings, creates the shared log object and registers the
' handlers. The handlers pass state to one another through shared fields: genericExceptionHandler
' fills the exception text, screenshot path and success flag before printExceptionToUI reads them.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Management


Imports GarroVik.Tools.Utilities

Namespace Logging

    Public Class clsUnhandledExceptionReport

#Region "Declarations"

        Private Declare Sub ExitProcess Lib "kernel32" (ByVal Errorlevel As Long)

        ''' <summary>
        ''' Fetched again from clsMasterLogger.GetInstance each time a report is logged.
        ''' </summary>
        Private Shared oMasterLogger As clsMasterLogger
        Private Shared oDatabase As IDB
        ''' <summary>
        ''' Created once per AddHandler call from its type argument, then re-initialised for every
        ''' report, so all reports reuse this one instance.
        ''' </summary>
        Private Shared oLog As ILog


        ''' <summary>
        ''' These are the backing fields of TakeScreenshot, DisplayDialog and DisplayDialogLevel.
        ''' </summary>
        Private Shared _bLogToScreenshot As Boolean, _bLogToUI As Boolean, _enLogTypeForUI As enLogType

        ''' <summary>
        ''' True only when the latest screenshot attempt returned a path; getFormatExceptionForUser
        ''' reads it to word the screenshot line.
        ''' </summary>
        Private Shared _bLogToScreenshotOK As Boolean
        Private Shared _bIgnoreDebugErrors As Boolean, _bKillAppOnException As Boolean, _bConsoleApp As Boolean

        ''' <summary>
        ''' Filled by genericExceptionHandler before any user message is built; _strException is
        ''' pasted unchanged at the end of that message.
        ''' </summary>
        Private Shared _strException As String, _strExceptionType As String

        ' constants
        Private Const _strScreenshotName As String = "UnhandledException"


        ' path where screenshot will be saved as
        Private Shared _strScreenshotFullPath As String = ""
        Private Shared _ScreenshotImageFormat As ImageFormat = ImageFormat.Png


#End Region



#Region "Handlers"
        ''' <summary>
        ''' The settings, the database delegate and the log object are set before the debugger
        ''' check, so they exist even when no handler gets installed. If IgnoreDebugErrors is on and
        ''' a debugger is attached, the method returns before registering anything and _bConsoleApp
        ''' keeps its previous value. Each handler is removed before it is added, so repeated calls
        ''' leave one registration. T needs a parameterless constructor, and it must be convertible
        ''' to clsGeneralLog because reports cast it.
        ''' </summary>
        Public Shared Sub [AddHandler](Of T As {ILog, New})(Optional dDatabase As clsMasterLogger.delegateLoggingDatabase = Nothing, Optional blnConsoleApp As Boolean = False)
            LoadConfigSettings()
            clsMasterLogger.DatabaseDelegate = dDatabase
            oLog = New T
            If IgnoreDebugErrors And Debugger.IsAttached Then
                Return
            End If
            Dim oParent As Reflection.Assembly = clsSysInfo.getParentAssembly()
            RemoveHandler Application.ThreadException, AddressOf throwThreadException
            AddHandler Application.ThreadException, AddressOf throwThreadException
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf setUnhandledExceptionHandler
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf setUnhandledExceptionHandler
            _bConsoleApp = blnConsoleApp
        End Sub

        ''' <summary>
        ''' Each switch is read from My.Settings by key through clsSettings. DisplayDialogLevel
        ''' comes from the integer under the screenshot log-level key and is cast directly to
        ''' enLogType, so a number with no matching member is kept unchanged.
        ''' </summary>
        Private Shared Sub LoadConfigSettings()
            TakeScreenshot = clsSettings.getConfigBoolean(My.Settings, "ExceptionHandler_TakeScreenshot", True, False)
            DisplayDialog = clsSettings.getConfigBoolean(My.Settings, "ExceptionHandler_DisplayDialog_UnHandledExceptions", True, False)
            IgnoreDebugErrors = clsSettings.getConfigBoolean(My.Settings, "ExceptionHandler_IgnoreDebugErrors", True, False)
            KillAppOnException = clsSettings.getConfigBoolean(My.Settings, "ExceptionHandler_KillAppOnException", True, False)
            DisplayDialogLevel = CType(clsSettings.getConfigInteger(My.Settings, "ExceptionHandler_TakeScreenshotLogLevel", 0, False), enLogType)
        End Sub

        ''' <summary>
        ''' Exceptions raised on Windows Forms UI threads arrive here through
        ''' Application.ThreadException and go straight to the generic handler.
        ''' </summary>
        Private Shared Sub throwThreadException(sender As System.Object, e As Threading.ThreadExceptionEventArgs)
            genericExceptionHandler(e.Exception)
        End Sub

        Private Shared Sub setUnhandledExceptionHandler(sender As System.Object, args As UnhandledExceptionEventArgs)
            ' ExceptionObject is cast to Exception, so a thrown object that is not an Exception
            ' makes this cast fail.
            Dim ex As System.Exception = CType(args.ExceptionObject, Exception)
            ' Either exception type, whatever raised it, is treated as a lost COM port. The user
            ' gets a fixed message, the event is logged and the process ends; the generic handler
            ' and its settings (screenshot, dialog, kill) are not used. Or evaluates both TypeOf
            ' tests.
            If TypeOf ex Is UnauthorizedAccessException Or TypeOf ex Is ObjectDisposedException Then
                'ignore COMPort memory lost after Transparent Mode -> MCU Reset(PnP) while this COMPort is opend by BasicControl (same memory spaceOMD?)
                'GE#LHH-1642
                Dim sErrorText As String = "Windows reported lost of system ressource COM port:" + ControlChars.NewLine + ControlChars.NewLine
                sErrorText += "This could occure by: " + ControlChars.NewLine
                sErrorText += "- removing an USBProg cable during runtime" + ControlChars.NewLine
                sErrorText += "- an installed serial port monitoring filter driver" + ControlChars.NewLine + ControlChars.NewLine
                sErrorText += "Please close this application before unplugging USBProg cable to prevent this issue."
                Dim sFollowText As String = "Sorry for your inconvenience - " + ControlChars.NewLine
                sFollowText += "You could try to save your work, then press 'OK' to close ConfigTool immediately"
                ' The dialog is built here but shown only after logging, so the entry is written
                ' before the user has to click.
                Dim MessageBox As Form = New UserControls.MessageDialog("ConfigTool must be closed (Lost of COM port detected)", "ConfigTool must be closed!", sErrorText, MessageBoxIcon.Hand, MessageBoxButtons.OK, UserControls.MessageDialog.UserDefaultButtonEnum.Button1, sFollowText)
                MessageBox.StartPosition = FormStartPosition.CenterScreen
                MessageBox.ShowInTaskbar = True
                ' No screenshot is taken on this path, so ScreenshotFullPath passes whatever an
                ' earlier report left, or an empty path.
                oMasterLogger = clsMasterLogger.GetInstance
                oLog.init(enLogType.ERROR, enLogStatus.FAILURE, "COM port lost", ex, True)

                oMasterLogger.logLog(Of clsGeneralLog)(CType(oLog, clsGeneralLog), ScreenshotFullPath)

                ' ShowDialog blocks until OK. Application.Exit then asks the message loops to
                ' close, and ExitProcess ends the process at once with exit code 1, so the Return
                ' below is not reached.
                MessageBox.ShowDialog()
                Application.Exit()
                ExitProcess(Math.Abs(1))
                Return
            Else
                genericExceptionHandler(ex)
            End If
        End Sub

        ''' <summary>
        ''' The default exception handler.
        ''' </summary>
        Private Shared Sub genericExceptionHandler(objException As System.Exception)
            ' take screenshot and log via event log (if not in debug IDE) and db
            Try
                ' Building the report can itself throw because it reads system and reflection
                ' data. If it does, a one-line message naming that error replaces the report and
                ' the later steps still run.
                _strException = getExceptionString(objException)
                _strExceptionType = objException.GetType.FullName
            Catch ex As Exception
                _strException = "Error '" & ex.Message & "' while generating exception string"
                _strExceptionType = ""
            End Try
            If Not _bConsoleApp Then
                ' The wait cursor is only used for non-console apps. Logging errors are caught
                ' below, so the cursor is always reset afterwards.
                clsTools.setWaitCursor(True)
            End If

            Try
                ' take screenshot and log to db

                If TakeScreenshot Then
                    ' The screenshot comes before logging so its path can go to logLog with the
                    ' entry. With TakeScreenshot off, the path from an earlier report, or an empty
                    ' one, is passed.
                    getExceptionScreenshot()
                End If
                oMasterLogger = clsMasterLogger.GetInstance
                ' The shared oLog is overwritten with this exception. Any failure while capturing
                ' or logging is swallowed, so the dialog and termination below still happen.
                oLog.init(enLogType.ERROR, enLogStatus.FAILURE, _strScreenshotName, objException, True)
                oMasterLogger.logLog(Of clsGeneralLog)(CType(oLog, clsGeneralLog), ScreenshotFullPath)
            Catch ex As Exception
                ' ignore error logging error
            End Try
            If Not _bConsoleApp Then
                clsTools.setWaitCursor(False)
            End If
            ' get application to fail gracefully - show UI, if requested
            If DisplayDialog Then
                ' printExceptionToUI decides between a dialog and console output based on
                ' _bConsoleApp.
                printExceptionToUI()
            End If

            ' kills running app if requested...
            If KillAppOnException Then
                ' killApp is called first, then Application.Exit. This happens only after the
                ' dialog or console prompt has returned.
                clsTools.killApp()
                Application.Exit()
            End If
        End Sub

#End Region

#Region "Properties"

        Public Shared Property IgnoreDebugErrors() As Boolean
            Get
                Return _bIgnoreDebugErrors
            End Get
            Set
                _bIgnoreDebugErrors = Value
            End Set
        End Property

        ''' <summary>
        ''' DisplayDialog is stored in _bLogToUI.
        ''' </summary>
        Public Shared Property DisplayDialog() As Boolean
            Get
                Return _bLogToUI
            End Get
            Set
                _bLogToUI = Value
            End Set
        End Property

        ''' <summary>
        ''' Loaded from the screenshot log-level setting in LoadConfigSettings.
        ''' </summary>
        Public Shared Property DisplayDialogLevel() As enLogType
            Get
                Return _enLogTypeForUI
            End Get
            Set
                _enLogTypeForUI = Value
            End Set
        End Property

        Public Shared Property KillAppOnException() As Boolean
            Get
                Return _bKillAppOnException
            End Get
            Set
                _bKillAppOnException = Value
            End Set
        End Property

        Public Shared Property ScreenshotImageFormat() As ImageFormat
            Get
                Return clsUnhandledExceptionReport._ScreenshotImageFormat
            End Get
            Set(value As ImageFormat)
                clsUnhandledExceptionReport._ScreenshotImageFormat = value
            End Set
        End Property

        Public Shared Property TakeScreenshot As Boolean
            Get
                Return _bLogToScreenshot
            End Get
            Set
                _bLogToScreenshot = Value
            End Set
        End Property

        ''' <summary>
        ''' getExceptionScreenshot overwrites this and clears it when a capture fails. Its value is
        ''' handed to the logger with every report.
        ''' </summary>
        Public Shared Property ScreenshotFullPath() As String
            Get
                Return _strScreenshotFullPath
            End Get
            Set
                _strScreenshotFullPath = Value
            End Set
        End Property

#End Region

#Region "Print"
        ''' <summary>
        ''' Try to show the user as much context as possible on how to repeat 
        ''' what they tried to do to get an exception.
        ''' </summary>

        Private Shared Sub printExceptionToUI()
            ' The wording matches what genericExceptionHandler does after this returns: it
            ' terminates only when KillAppOnException is set.
            Dim whatHappened As String
            If KillAppOnException Then
                whatHappened = "When you click OK, the application will close."
            Else
                whatHappened = "The action you requested was not performed."
            End If

            ' Non-console apps get a modal dialog from clsHandledExceptionReport with the
            ' formatted report as its details. Console apps get console output instead.
            If Not _bConsoleApp Then
                'GE#LHH-987 - Better error handling while filter driver is missing
                'GE#LHH-1569 - ConfigTool crash stays on the screen
                clsHandledExceptionReport.showDialog(
                    "There was an unexpected error in this application. This may be due to a programming bug.",
                    whatHappened,
                    "Restart the application, and try repeating your last action. Try alternative methods of performing the same action.",
                    getFormatExceptionForUser(False),
                    "ConfigTool has encountered a problem",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Hand,
                    clsHandledExceptionReport.UserErrorDefaultButtonEnum.Default)
            Else
                printExceptionToConsole()
            End If
        End Sub

        Private Shared Sub printExceptionToConsole()
            Console.WriteLine("This application encountered an unexpected problem.")
            Console.WriteLine(getFormatExceptionForUser(True))
            Console.WriteLine("The application must now terminate. Press ENTER to continue...")
            ' Blocks until a line is read, so a console app pauses here before any termination
            ' that follows.
            Console.ReadLine()
        End Sub


        ''' <summary>
        ''' Builds the text the user sees. Only the dialog form has the assistance sentence and uses
        ''' the Unicode bullet U+2022; the console form uses a hyphen. The screenshot line appears
        ''' only when TakeScreenshot is on, and it reports either the saved path or a failure,
        ''' depending on _bLogToScreenshotOK. The detailed exception text always comes last.
        ''' </summary>
        Private Shared Function getFormatExceptionForUser(ByVal blnConsoleApp As Boolean) As String
            Dim ret As New StringBuilder()
            Dim strBullet As String
            If blnConsoleApp Then
                strBullet = "-"
            Else
                strBullet = ChrW(&H2022)
            End If
            With ret
                If Not blnConsoleApp Then
                    .Append("If you need immediate assistance, contact the development team of this application.")
                End If
                .Append(Environment.NewLine)
                .Append(Environment.NewLine)
                .Append("The following information about the error was automatically captured: ")
                .Append(Environment.NewLine)
                .Append(Environment.NewLine)
                If TakeScreenshot Then
                    .Append(" ")
                    .Append(strBullet)
                    .Append(" ")
                    If _bLogToScreenshotOK Then
                        .Append("a screenshot was taken of the desktop at:")
                        .Append(Environment.NewLine)
                        .Append("   ")
                        .Append(ScreenshotFullPath)
                    Else
                        .Append("a screenshot could NOT be taken of the desktop.")
                    End If
                    .Append(Environment.NewLine)
                End If
                .Append(Environment.NewLine)
                .Append(Environment.NewLine)
                .Append("Detailed error information follows:")
                .Append(Environment.NewLine)
                .Append(Environment.NewLine)
                .Append(_strException)
            End With
            Return ret.ToString()
        End Function

#End Region

#Region "get exception message and context"

        ''' <summary>
        ''' Enhanced stack-trace-to-string creation (including file, line, byte info and the codebase
        ''' (dll/exe path)).
        ''' </summary>
        ''' <returns>A string containing a stack trace with file and line info, al la Java.</returns>

        Private Shared Function getEnhancedStackTrace(ByVal objStackTrace As StackTrace, Optional ByVal strSkipClassName As String = "") As String

            ' Renders the chosen frames in order, frame 0 first, between a heading and a closing
            ' blank line.
            Dim i As Integer
            Dim ret As New StringBuilder()
            ret.Append(Environment.NewLine)
            ret.Append("---- Stack Trace ----")
            ret.Append(Environment.NewLine)
            For i = 0 To objStackTrace.FrameCount - 1
                Dim sf As StackFrame = objStackTrace.GetFrame(i)
                Dim mi As System.Reflection.MemberInfo = sf.GetMethod()
                ' A frame is skipped when its declaring type's name contains strSkipClassName; an
                ' empty filter keeps every frame.
                If strSkipClassName = "" OrElse mi.DeclaringType.Name.IndexOf(strSkipClassName) <= -1 Then
                    ret.Append(getStackFrameString(sf))
                End If
            Next
            ret.Append(Environment.NewLine)
            Return ret.ToString()

        End Function


        Public Shared Function getEnhancedStackTrace(ByVal objException As Exception) As String

            ' Passing True asks for file and line data. That data exists only when symbols are
            ' available; otherwise getStackFrameString uses the native-offset form.
            Dim st As New StackTrace(objException, True)
            Return getEnhancedStackTrace(st, "")

        End Function


        Public Shared Function getEnhancedStackTrace() As String

            ' Captures the current call stack rather than an exception's, leaving out frames whose
            ' declaring type's name contains ExceptionManager.
            Dim st As StackTrace = New StackTrace(True)
            Return getEnhancedStackTrace(st, "ExceptionManager")

        End Function

        Private Shared Function getStackFrameString(ByVal sf As StackFrame) As String
            Dim ret As New StringBuilder()
            Dim i As Integer
            Dim mi As System.Reflection.MemberInfo = sf.GetMethod
            With ret
                .Append("   ")
                .Append(mi.DeclaringType.Namespace)
                .Append(".")
                .Append(mi.DeclaringType.Name)
                .Append(".")
                .Append(mi.Name)

                ' Add parameters as well.
                Dim objParams As System.Reflection.ParameterInfo() = sf.GetMethod.GetParameters()

                .Append("(")
                ' The counter adds the separator only before the second and later parameters.
                i = 0
                For Each param As System.Reflection.ParameterInfo In objParams
                    i += 1
                    If i > 1 Then .Append(", ")
                    .Append(param.Name)
                    .Append(" As ")
                    .Append(param.ParameterType.Name)
                Next
                .Append(")")
                .Append(Environment.NewLine)

                .Append("       ")
                ' A missing or empty file name means there are no symbols. The frame is then
                ' identified by the parent assembly's file name and the native offset, padded to
                ' five digits.
                If sf.GetFileName Is Nothing OrElse sf.GetFileName().Length() = 0 Then
                    .Append(Path.GetFileName(clsSysInfo.getParentAssembly.CodeBase))
                    .Append(": N ")
                    .Append(String.Format("{0:#00000}", sf.GetNativeOffset))

                Else
                    .Append(Path.GetFileName(sf.GetFileName))

                    .Append(": line ")

                    .Append(String.Format("{0:#0000}", sf.GetFileLineNumber))

                    .Append(", col ")

                    .Append(String.Format("{0:#00}", sf.GetFileColumnNumber))

                    ' The IL offset is shown only when the runtime knows it.
                    If (sf.GetILOffset <> StackFrame.OFFSET_UNKNOWN) Then
                        .Append(", IL ")
                        .Append(String.Format("{0:#0000}", sf.GetILOffset))

                    End If

                End If

                .Append(Environment.NewLine)
            End With
            Return ret.ToString()

        End Function


        ''' <summary>
        ''' Builds a block of labelled lines about the machine and the parent assembly. Each lookup
        ''' that can fail has its own Try, so an error message takes the place of that value and the
        ''' rest of the block is still written.
        ''' </summary>
        Public Shared Function getSysInfoString(Optional bIncludeStackTrace As Boolean = False) As String

            Dim specialDomains As New List(Of String) From {"SI", "US1", "CN1", "HR1", "SI.GARROVIK.AT", "US1.GARROVIK.AT", "CN1.GARROVIK.AT", "HR1.GARROVIK.AT", "GARROVIK.AT", "GARROVIK.NET", "GARROVIK"}
            Dim ret As New StringBuilder()
            With ret
                .Append("Date and Time:         ")
                .Append(Date.Now)
                .Append(Environment.NewLine)
                .Append("Ticks:                 ")
                .Append(Environment.TickCount)
                .Append(" (" & clsSysInfo.getUptime(True) & ")")
                .Append(Environment.NewLine)

                .Append("OS:                    ")
                .Append(Environment.OSVersion.ToString())
                Dim iOSBits As Integer = clsSysInfo.getOSBits()
                ' The bitness line is written only when getOSBits returns a positive number.
                If iOSBits > 0 Then
                    .Append(Environment.NewLine)
                    .Append("CPU:                    ")
                    .Append(iOSBits.ToString & "bit")
                End If

                .Append(Environment.NewLine)
                .Append("CLR:                   ")
                .Append(Environment.Version.ToString())

                .Append(Environment.NewLine)
                .Append("Culture:               ")
                .Append(System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name)
                .Append(" / " & System.Globalization.CultureInfo.CurrentUICulture.ToString())
                Try
                    .Append(" (")
                    ' The group, decimal, date and time separators are joined together. Under
                    ' en-US this gives ",./:".
                    .Append((System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator + System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator + System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator + System.Globalization.DateTimeFormatInfo.CurrentInfo.TimeSeparator))
                    .Append(")")
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Domain Name:           ")
                .Append(clsSysInfo.getCurrentDomain())

                ' The domain is compared with every entry of specialDomains, ignoring case.
                ' Machine name, user identity and IP are shown only on a match; otherwise the user
                ' is shown through getPseudoAnonymous and the other two lines are left out.
                If specialDomains.Any(Function(x) String.Compare(clsSysInfo.getCurrentDomain.ToUpper(), x.ToUpper()) = 0) Then
                    .Append(Environment.NewLine)
                    .Append("Machine Name:          ")
                    .Append(clsSysInfo.getPCName())

                    .Append(Environment.NewLine)
                    .Append("Current User:          ")
                    .Append(clsSysInfo.getUserIdentity)

                    .Append(Environment.NewLine)
                    .Append("IP Address:            ")
                    .Append(clsSysInfo.getCurrentIP())

                Else
                    .Append(Environment.NewLine)
                    .Append("Current User:          ")
                    .Append(clsSysInfo.getPseudoAnonymous(clsSysInfo.getUserIdentity))
                End If
                .Append(Environment.NewLine)
                .Append("Admin:                 ")

                Try
                    .Append(clsSysInfo.isAdmin())
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Application Domain:    ")
                ' CUI-149 Unauthorized access to codebase property information (path)
                Try
                    .Append(AppDomain.CurrentDomain.FriendlyName)
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Assembly Codebase:     ")
                ' CUI-149 Unauthorized access to codebase property information (path)
                Try
                    .Append(clsSysInfo.getParentAssembly.CodeBase)
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Assembly Full Name:    ")

                Try
                    .Append(clsSysInfo.getParentAssembly.FullName)
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try


                .Append(Environment.NewLine)
                .Append("Assembly Version:      ")

                Try
                    .Append(clsSysInfo.getParentAssembly().GetName.Version.ToString)
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Assembly Build Date:   ")

                Try
                    .Append(clsSysInfo.getAssemblyBuildDate(clsSysInfo.getParentAssembly, False).ToString)
                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)

                ' When requested, this adds the stack at the point of this call, not an
                ' exception's stack.
                If bIncludeStackTrace Then
                    .Append(Environment.NewLine)
                    .Append(getEnhancedStackTrace())
                End If


            End With
            Return ret.ToString()

        End Function

        ''' <summary>
        ''' Inner exceptions are rendered first, recursively. For A wrapping B wrapping C the text
        ''' shows C, then B, then A, each level marked with Inner and Outer markers. Every level
        ''' repeats the full system-info block, and each field has its own Try so one unreadable
        ''' property does not stop the report.
        ''' </summary>
        Public Shared Function getExceptionString(objException As System.Exception) As String
            Dim ret As New StringBuilder()
            With ret
                If Not (objException.InnerException Is Nothing) Then
                    .Append("(Inner Exception)")
                    .Append(Environment.NewLine)
                    .Append(getExceptionString(objException.InnerException))
                    .Append(Environment.NewLine)
                    .Append("(Outer Exception)")
                    .Append(Environment.NewLine)
                End If
                .Append(getSysInfoString())
                .Append("Exception Source:      ")

                Try
                    .Append(objException.Source)

                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Exception Type:        ")

                Try
                    .Append(objException.GetType.FullName)

                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Exception Message:     ")

                Try
                    .Append(objException.Message)

                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)
                .Append("Exception Target Site: ")

                Try
                    ' TargetSite can be Nothing. Reading Name then throws, and the catch writes
                    ' that error message in place of the name.
                    .Append(objException.TargetSite.Name)

                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)

                Try
                    Dim strTrace As String = getEnhancedStackTrace(objException)
                    .Append(strTrace)

                Catch exLocal As Exception
                    .Append(exLocal.Message)
                End Try

                .Append(Environment.NewLine)

            End With
            Return ret.ToString()

        End Function

        ''' <summary>
        ''' A non-empty result from takeAndGetScreenshot is treated as the path of the saved image
        ''' and marks success. An empty result clears the path and marks failure, which the user
        ''' message then reports.
        ''' </summary>
        Private Shared Sub getExceptionScreenshot()
            Dim strScreenshotOutput As String
            strScreenshotOutput = ""

            strScreenshotOutput = clsTools.takeAndGetScreenshot(_strScreenshotName)

            If strScreenshotOutput <> "" Then
                ' it worked
                ScreenshotFullPath = strScreenshotOutput
                _bLogToScreenshotOK = True
            Else
                ' it didn't work
                ScreenshotFullPath = ""
                _bLogToScreenshotOK = False
            End If
        End Sub

#End Region

    End Class

End Namespace
