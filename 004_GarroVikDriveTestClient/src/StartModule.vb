' Runs as a command-line client that passes its arguments over a named pipe to a ConfigTool
' process in DT server mode and returns the outcome as the process exit code. Main reads the pipe
' name and timeouts from settings and parses the switches. It then prints help, launches
' ConfigTool for the error codes, or connects to the pipe, starting ConfigTool with /dtserver when
' no server answers. Requests go through SendMessageWait, which polls flags that
' NamedPipeMessageReceivedEvent sets when a reply with the matching message ID arrives. Other
' messages update oClientServerState and signal oAutoResetEvent, on which Main blocks until the
' measurement ends or the server disconnects. Main finishes through DoCloseCMD, which ends the
' process.
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text

Imports Garrovik.NamedPipeHandler.clsDTCMD

Imports Microsoft.VisualBasic


Module StartModule

	''' <summary>
	''' Win32 ExitProcess ends the whole process at once and never returns, so any code after a
	''' DoCloseCMD call does not run. The value passed becomes the errorlevel that the calling
	''' script sees.
	''' </summary>
	<DllImport("kernel32", EntryPoint:="ExitProcess", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
	Public Sub ExitProcess(ByVal Errorlevel As Int64)
	End Sub

	'configuration properties
	Private Const C_CONFIGTOOL_NAME As String = "ConfigTool"
	Private Const C_CONFIGTOOL_EXE As String = "ConfigTool.exe"
	''' <summary>
	''' Key in My.Settings for the pipe name. When the key is missing or empty, C_DEFAULT_PIPENAME
	''' is kept.
	''' </summary>
	Private Const C_APPSETTINGS_PIPENAME As String = "AppSettings_PipeName"
	Private Const C_DEFAULT_PIPENAME As String = "LDDriveTestPipe"

	''' <summary>
	''' Settings keys for the four timeouts, all in milliseconds. Each one falls back to its
	''' C_DEFAULT_ constant when it is missing, unreadable or not positive.
	''' </summary>
	Private Const C_APPSETTINGS_DTServerStartTimeout As String = "AppSettings_DTServerStart_Timeout"
	Private Const C_APPSETTINGS_DTServerCMDTimeout As String = "AppSettings_DTServerCMD_Timeout"
	Private Const C_APPSETTINGS_DTServerSTOPCMDTimeout As String = "AppSettings_DTServerStopCMD_Timeout"
	Private Const C_APPSETTINGS_DTServerEXITCMDTimeout As String = "AppSettings_DTServerExitCMD_Timeout"

	''' <summary>
	''' Default timeouts in milliseconds. The start timeout gives CheckConnectDTServerRunning 30000
	''' / 500 = 60 connect attempts.
	''' </summary>
	Private Const C_DEFAULT_DTSERVER_START_TIMEOUT As Integer = 30000
	Private Const C_DEFAULT_DTSERVER_CMD_TIMEOUT As Integer = 2500
	Private Const C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT As Integer = 5000
	Private Const C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT As Integer = 10000

	''' <summary>
	''' Outcome that the pipe event handlers record for Main to read once oAutoResetEvent is
	''' signalled. IDLE means no terminal message has arrived yet.
	''' </summary>
	Private Enum ClientServerStateEnum
		IDLE
		SERVER_DISCONNECTED
		MEASUREMENT_IN_PROGRESS
		MEASUREMENT_FINISHED
	End Enum

	Private strCommandLine As String
	Private strNamedPipeName As String = C_DEFAULT_PIPENAME
	Private iDTServerStartTimeout As Integer = C_DEFAULT_DTSERVER_START_TIMEOUT
	Private iDTServerCMDTimeout As Integer = C_DEFAULT_DTSERVER_CMD_TIMEOUT
	Private iDTServerSTOPCMDTimeout As Integer = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
	Private iDTServerEXITCMDTimeout As Integer = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT

	Private oNamedPipeClient As Garrovik.NamedPipeHandler.clsNamedPipeClient

	Private bMessagebox As Boolean = False
	Private bShowHelp As Boolean = False
	Private bShowErrorCodes As Boolean = False
	Private bStartDTServer As Boolean = False
	Private bExitDTServer As Boolean = False
	Private bStopMeasurement As Boolean = False

    ''' <summary>
    ''' Signalled only by the event handlers, for a terminal server message or a disconnect. Main
    ''' waits on it after a measurement command has been accepted.
    ''' </summary>
    Private oAutoResetEvent As AutoResetEvent

	''' <summary>
	''' Handshake state shared between SendMessageWait and NamedPipeMessageReceivedEvent. The sender
	''' stores the ID it expects and clears the received flag, and the handler raises the flag when
	''' a message with that ID arrives.
	''' </summary>
	Private sWaitMessageID As String = ""
	''' <summary>
	''' Running counter for message IDs. It is only changed through Interlocked.Increment in
	''' GetMessageID.
	''' </summary>
	Private iMessageCounter As Integer = 0
	Private bWaitForAcknowledge As Boolean = False
	Private bAcknowledgmentReceived As Boolean = False

	''' <summary>
	''' Written by the event handlers and read by Main only after the wait on oAutoResetEvent ends.
	''' </summary>
	Private oClientServerState As ClientServerStateEnum = ClientServerStateEnum.IDLE

	''' <summary>
	''' The last measurement-finished message. Its Data is parsed into the exit code.
	''' </summary>
	Private oResultMessage As S_DTCMD = Nothing
	''' <summary>
	''' Every valid incoming message is stored here under its MessageID. A later message with the
	''' same ID replaces the earlier one.
	''' </summary>
	Private oMessagesReceived As New System.Collections.Generic.Dictionary(Of String, S_DTCMD)

	''' <summary>
	''' The queue lock guards oMessagesReceived. The send lock allows one request at a time to await
	''' its reply. The receive lock serialises the handling of incoming messages.
	''' </summary>
	Private oMessageQueueLockObject As New Object
	Private oSendMessageLockObject As New Object
	Private oRecieveMessageLockObject As New Object


	''' <summary>
	''' Decides the exit code. Settings are read first, then switches are parsed, then exactly one
	''' action runs, in this priority: help, error codes, exit server, stop measurement, start
	''' server, or forward the command line as a measurement.
	''' </summary>
	Sub Main()

		Dim intCOMErrorLevel As enCommunicationErrors = enCommunicationErrors.OK

		Dim strParameterSplit As String = ""
		Dim strParameter As String = ""
		Dim strParamNew As New System.Collections.Generic.List(Of String)

		Try
			Dim strConfigToolPath As String = Environment.CurrentDirectory + C_CONFIGTOOL_EXE
			' ConfigTool.exe is looked up in the application's base directory. That string is a
			' plain concatenation, so it relies on BaseDirectory ending with a separator.
			strConfigToolPath = AppDomain.CurrentDomain.BaseDirectory + C_CONFIGTOOL_EXE

			Try
				Dim strPipeName As String = CType(My.Settings.Item(C_APPSETTINGS_PIPENAME), String)
				' In Visual Basic, comparing a string with Nothing treats Nothing as "", so both a
				' missing value and an empty value keep the default pipe name.
				If strPipeName <> Nothing Then
					strNamedPipeName = strPipeName
				End If
			Catch ex As Exception
				strNamedPipeName = C_DEFAULT_PIPENAME
			End Try

			' Each timeout is read in its own Try, so one bad value does not reset the others. For
			' example, a setting of 0 or -5 becomes the default.
			Try
				iDTServerStartTimeout = CType(My.Settings.Item(C_APPSETTINGS_DTServerStartTimeout), Integer)
				If iDTServerStartTimeout <= 0 Then
					iDTServerStartTimeout = C_DEFAULT_DTSERVER_START_TIMEOUT
				End If
			Catch ex As Exception
				iDTServerStartTimeout = C_DEFAULT_DTSERVER_START_TIMEOUT
			End Try
			Try
				iDTServerCMDTimeout = CType(My.Settings.Item(C_APPSETTINGS_DTServerCMDTimeout), Integer)
				If iDTServerCMDTimeout <= 0 Then
					iDTServerCMDTimeout = C_DEFAULT_DTSERVER_CMD_TIMEOUT
				End If
			Catch ex As Exception
				iDTServerCMDTimeout = C_DEFAULT_DTSERVER_CMD_TIMEOUT
			End Try
			Try
				iDTServerSTOPCMDTimeout = CType(My.Settings.Item(C_APPSETTINGS_DTServerSTOPCMDTimeout), Integer)
				If iDTServerSTOPCMDTimeout <= 0 Then
					iDTServerSTOPCMDTimeout = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
				End If
			Catch ex As Exception
				iDTServerSTOPCMDTimeout = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
			End Try
			Try
				iDTServerEXITCMDTimeout = CType(My.Settings.Item(C_APPSETTINGS_DTServerEXITCMDTimeout), Integer)
				If iDTServerEXITCMDTimeout <= 0 Then
					iDTServerEXITCMDTimeout = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT
				End If
			Catch ex As Exception
				iDTServerEXITCMDTimeout = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT
			End Try


			Dim strCMDParameter() As String = Split(Command(), "|")

			'get parameter from command line
			Dim strCMDLineParameter() As String = SplitCMDLineParameter(Command())

			Dim strNewParam As New List(Of String)
			' An empty command line yields a single "" element. That path exits right away with
			' USER_CANCEL.
			If strCMDLineParameter.Length > 0 AndAlso strCMDLineParameter(0) <> "" Then
				For Each strParameter In strCMDLineParameter
					strParameterSplit = ""
					Dim intSplitPos As Integer = strParameter.IndexOf("=")
					' A parameter such as "/port=COM1" splits into the name "/port" and the value
					' "COM1". A parameter with nothing after the '=', such as "/port=", is turned
					' into "/help". A parameter with no '=' is matched by its whole text.
					If intSplitPos > 0 Then
						strParameterSplit = strParameter.Substring(0, intSplitPos)
						strParameterSplit = strParameterSplit.TrimEnd(" "c)
						Dim len As Integer = strParameter.Length - intSplitPos - 1
						Dim strParamValue As String = ""
						If len > 0 Then
							strParamValue = strParameter.Substring(intSplitPos + 1, strParameter.Length - intSplitPos - 1)
							strParamValue = strParamValue.TrimEnd(" "c)
						Else
							strParameterSplit = "/help"
						End If
					Else
						strParameterSplit = strParameter
					End If

					' Matching ignores case. If several switches are given, the If/ElseIf chain
					' below acts only on the highest-priority one.
					Select Case strParameterSplit.ToLower
						Case "/help", "help", "--help", "/?"
							bShowHelp = True

						Case "/errorcodes", "/showerrorcodes"
							bShowErrorCodes = True

						Case "/dtserver", "dtserver", "/startdtserver", "startdtserver"
							bStartDTServer = True

						Case "/exitdtserver", "exitdtserver", "/exit", "exit"
							bExitDTServer = True

						Case "/stopmeasurement", "stopmeasurement", "/stop", "stop"
							bStopMeasurement = True

						Case "/msg", "msg", "/msgbox", "/showmsgbox"
							bMessagebox = True
						Case Else
							' Unrecognised parameters are kept in their full name=value form.
							strNewParam.Add(strParameter)
					End Select

				Next
			Else
				'STOP
				DoCloseCMD(enCommunicationErrors.USER_CANCEL)
			End If

			If bShowHelp Then
				Console.WriteLine(GetHelpText)
				DoCloseCMD(enCommunicationErrors.OK)

			ElseIf bShowErrorCodes Then
				' The exit code of ConfigTool /errorcodes is passed through unchanged as this
				' program's exit code.
				If File.Exists(strConfigToolPath) Then
					Dim oProcessinfo As New ProcessStartInfo(strConfigToolPath)
					oProcessinfo.UseShellExecute = True
					oProcessinfo.Arguments = "/errorcodes"
					Dim oProcessHelp As Process = Process.Start(oProcessinfo)
					oProcessHelp.WaitForExit()
					DoCloseCMD(CType(oProcessHelp.ExitCode, enCommunicationErrors))
				Else
					DoCloseCMD(enCommunicationErrors.FILE_NOT_FOUND_ERROR)
				End If
			Else

				' The event handlers are attached before any Connect, so replies to the first echo
				' probe are already delivered to NamedPipeMessageReceivedEvent.
				oNamedPipeClient = New Garrovik.NamedPipeHandler.clsNamedPipeClient(strNamedPipeName)

				AddHandler oNamedPipeClient.eMessageReceivedEvent, AddressOf NamedPipeMessageReceivedEvent
				AddHandler oNamedPipeClient.eServerDisconnectedEvent, AddressOf NamedPipeServerDisconnectedEvent

				' A running ConfigTool process only triggers a pipe probe. The server counts as
				' running only if that probe connects.
				Dim arrProcess() As Process = Process.GetProcessesByName(C_CONFIGTOOL_NAME)
				Dim bProgramRunning As Boolean = False
				If arrProcess Is Nothing OrElse arrProcess.Length > 0 Then
					For Each process As Process In arrProcess
						bProgramRunning = True
						Exit For
					Next
				End If


				' Created signalled and then reset at once, so the event starts unsignalled. Only
				' a server message or a disconnect releases the waits below.
				oAutoResetEvent = New AutoResetEvent(True)
                oAutoResetEvent.Reset()


				'DriveTest is running already!
				If bProgramRunning Then
					' The probe uses the 5000 ms constant, which gives 10 connect attempts.
					bProgramRunning = CheckConnectDTServerRunning(C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT)
				End If

				If bExitDTServer Then
					If Not bProgramRunning Then
						intCOMErrorLevel = enCommunicationErrors.DTSERVER_NOT_RUNNING_ERROR
					Else
						Dim oReceivedMessage As S_DTCMD = Nothing
						' Sends the exit request and waits up to iDTServerEXITCMDTimeout for the
						' reply with the same message ID. Only that acknowledgement is checked.
						If SendMessageWait(enCMD.CMD_EXIT_DTSERVER, "", oReceivedMessage, iDTServerEXITCMDTimeout) Then
							intCOMErrorLevel = enCommunicationErrors.OK
						Else
							intCOMErrorLevel = enCommunicationErrors.DTSERVER_CONNECTION_ERROR
						End If
					End If
				ElseIf bStopMeasurement Then
					If Not bProgramRunning Then
						intCOMErrorLevel = enCommunicationErrors.USER_CANCEL
					Else
						Dim oReceivedMessage As S_DTCMD = Nothing
						' After the stop request is acknowledged, the loop polls every 100 ms with
						' no upper limit. It ends only when a terminal server message or a
						' disconnect sets the event.
						If SendMessageWait(enCMD.CMD_STOP_MEASUREMENT, "", oReceivedMessage, iDTServerSTOPCMDTimeout) Then
							'waiting for result
							Do While Not oAutoResetEvent.WaitOne(100, True)
							Loop
							intCOMErrorLevel = enCommunicationErrors.OK
						Else
							intCOMErrorLevel = enCommunicationErrors.DTSERVER_CONNECTION_ERROR
						End If
					End If

				ElseIf bStartDTServer Then
					'start DriveTest in DT server mode
					If Not bProgramRunning Then
						' Launches ConfigTool /dtserver and waits for its message loop to go idle.
						' It then probes the pipe for up to iDTServerStartTimeout.
						If File.Exists(strConfigToolPath) Then
							Dim oProcessinfo As New ProcessStartInfo(strConfigToolPath)
							oProcessinfo.UseShellExecute = True
							oProcessinfo.Arguments = "/dtserver"
							Dim oProcessHelp As Process = Process.Start(oProcessinfo)
							oProcessHelp.WaitForInputIdle()

							'----------------------------------------------
							'try to connect to dtserver

							bProgramRunning = CheckConnectDTServerRunning(iDTServerStartTimeout)
							If bProgramRunning Then
								intCOMErrorLevel = enCommunicationErrors.OK
							Else
								intCOMErrorLevel = enCommunicationErrors.DTSERVER_CONNECTION_ERROR
							End If
						Else
							intCOMErrorLevel = enCommunicationErrors.FILE_NOT_FOUND_ERROR
						End If
					Else
						' Asking to start a server while one already answers on the pipe is
						' reported as an error.
						intCOMErrorLevel = enCommunicationErrors.DTSERVER_NAMEDPIPE_SERVER_ERROR
					End If

				Else
					'build cmd parameter for DT in DT server mode
					Dim strDTCMD As String = String.Join(" ", strNewParam.ToArray)
					'send cmd parameter to DT in DT server mode

					If Not bProgramRunning Then
						' When no server answers, a measurement request starts one just as
						' /startdtserver does. FILE_NOT_FOUND_ERROR is kept if ConfigTool.exe is
						' absent.
						If File.Exists(strConfigToolPath) Then
							Dim oProcessinfo As New ProcessStartInfo(strConfigToolPath)
							oProcessinfo.UseShellExecute = True
							oProcessinfo.Arguments = "/dtserver"
							Dim oProcessHelp As Process = Process.Start(oProcessinfo)
							oProcessHelp.WaitForInputIdle()

							'----------------------------------------------
							'try to connect to dtserver

							bProgramRunning = CheckConnectDTServerRunning(iDTServerStartTimeout)
						Else
							intCOMErrorLevel = enCommunicationErrors.FILE_NOT_FOUND_ERROR
						End If
					End If

                    If bProgramRunning Then

                        Dim oReceivedMessage As S_DTCMD = Nothing
                        ' The whole raw command line is sent as the request data, including any
                        ' switches that were parsed locally.
                        If SendMessageWait(enCMD.CMD_DTCMD, Command(), oReceivedMessage, iDTServerCMDTimeout) Then

                            '########################################################################################################

                            If oReceivedMessage.Valid AndAlso oReceivedMessage.DTCMD = enCMD.CMD_DTCMD_ACCEPTED Then

                                '########################################################################################################

                                Do While Not oAutoResetEvent.WaitOne(1000, True)
                                    Thread.Sleep(1)
                                Loop

                                '########################################################################################################

                                Select Case oClientServerState
                                    ' IDLE after the signal means the handler's Case Else fired,
                                    ' so an unexpected command arrived. MEASUREMENT_IN_PROGRESS
                                    ' means the server reported a measurement already running.
                                    Case ClientServerStateEnum.IDLE
                                        intCOMErrorLevel = enCommunicationErrors.GENERAL_ERROR

                                    Case ClientServerStateEnum.MEASUREMENT_FINISHED
                                        If oResultMessage.Valid Then
                                            Select Case oResultMessage.DTCMD
                                                Case enCMD.CMD_MEASUREMENT_FINISHED,
                                                    enCMD.CMD_STATUS_MEASUREMENT_FINISHED
                                                    ' The server reports its result as the name of an
                                                    ' enCommunicationErrors member, and Enum.Parse also
                                                    ' accepts a numeric string. If the Data cannot be
                                                    ' parsed, the current status is requested from the
                                                    ' server as a fallback.
                                                    Try
                                                        'only getting here in measurement finished
                                                        intCOMErrorLevel = CType([Enum].Parse( _
                                                            GetType(enCommunicationErrors), oResultMessage.Data), enCommunicationErrors)
                                                    Catch ex As Exception 'if CMD result parameter not valid get it from DT app server states
                                                        '-> may be happens in case of timing problems during first start of DT in server mode
                                                        oReceivedMessage = Nothing
                                                        ' Fallback query. Only a
                                                        ' CMD_STATUS_MEASUREMENT_FINISHED reply whose Data
                                                        ' parses gives a real code; any other reply maps to
                                                        ' DTSERVER_INVALID_DATA_ERROR.
                                                        If SendMessageWait(enCMD.CMD_GET_SERVERSTATUS, _
                                                                    "", oReceivedMessage, iDTServerCMDTimeout) Then
                                                            If oReceivedMessage.Valid Then
                                                                Select Case oReceivedMessage.DTCMD
                                                                    Case enCMD.CMD_STATUS_MEASUREMENT_FINISHED
                                                                        Try
                                                                            intCOMErrorLevel = CType([Enum].Parse( _
                                                    GetType(enCommunicationErrors), oReceivedMessage.Data), enCommunicationErrors)
                                                                            Exit Try
                                                                        Catch ex2 As Exception
                                                                            intCOMErrorLevel = enCommunicationErrors.DTSERVER_INVALID_DATA_ERROR
                                                                        End Try
                                                                    Case Else
                                                                        intCOMErrorLevel = enCommunicationErrors.DTSERVER_INVALID_DATA_ERROR
                                                                End Select
                                                            Else
                                                                intCOMErrorLevel = enCommunicationErrors.DTSERVER_INVALID_DATA_ERROR
                                                            End If
                                                        Else
                                                            ' The status query got no acknowledgement within
                                                            ' iDTServerCMDTimeout.
                                                            intCOMErrorLevel = enCommunicationErrors.DTSERVER_SEND_ERROR
                                                        End If
                                                    End Try
                                                Case Else
                                                    '-------------------------------------------------------------------------
                                                    intCOMErrorLevel = enCommunicationErrors.DTSERVER_INVALID_DATA_ERROR
                                            End Select
                                        Else
                                            intCOMErrorLevel = enCommunicationErrors.DTSERVER_SEND_ERROR
                                        End If

                                    Case ClientServerStateEnum.MEASUREMENT_IN_PROGRESS
                                        intCOMErrorLevel = enCommunicationErrors.GENERAL_ERROR

                                    Case ClientServerStateEnum.SERVER_DISCONNECTED
                                        intCOMErrorLevel = enCommunicationErrors.DTSERVER_DISCONNECTED_ERROR

                                    Case Else
                                        intCOMErrorLevel = enCommunicationErrors.GENERAL_ERROR
                                End Select

                                '########################################################################################################

                            ElseIf oReceivedMessage.Valid AndAlso oReceivedMessage.DTCMD = enCMD.CMD_DTCMD_FAILED_MEASUREMENT_ALREADY_IN_PROGRESS Then
                                ' The server refused because another measurement is running. This
                                ' reply comes back as the acknowledgement, so the event is never
                                ' waited on here.
                                intCOMErrorLevel = enCommunicationErrors.DTSERVER_MEASUREMENT_IN_PROGRESS_ERROR
                            Else
                                intCOMErrorLevel = enCommunicationErrors.DTSERVER_SEND_ERROR
                            End If

                            '########################################################################################################
                        Else
                            intCOMErrorLevel = enCommunicationErrors.DTSERVER_CONNECTION_ERROR
                        End If

                        ' The pipe is disconnected only on the measurement path. The other paths
                        ' end without a Disconnect when the process exits.
                        oNamedPipeClient.Disconnect()

                        '########################################################################################################

                    ElseIf intCOMErrorLevel = enCommunicationErrors.OK Then
                        intCOMErrorLevel = enCommunicationErrors.DTSERVER_CONNECTION_ERROR
                    End If
                End If
            End If


		Catch win32ex As Win32Exception
			' Any exception, including a failed Process.Start, ends with GENERAL_ERROR instead of
			' an unhandled crash.
			intCOMErrorLevel = enCommunicationErrors.GENERAL_ERROR
		Catch ex As Exception
			intCOMErrorLevel = enCommunicationErrors.GENERAL_ERROR
		End Try

		' Single exit point for the connecting paths. The /msg switch adds a message box showing
		' the result.
		DoCloseCMD(intCOMErrorLevel, bMessagebox)
	End Sub

	''' <summary>
	''' Removes quote characters only when the string starts with one, and then removes them
	''' everywhere. For example, """C:\a b""" becomes C:\a b. Character code 31 is handled the same
	''' way.
	''' </summary>
	Public Function CleanCMDLineParameter(ByVal strPath As String) As String

		If strPath.StartsWith(""""c.ToString) Then
			strPath = strPath.Replace(""""c.ToString, "")
		End If
		If strPath.StartsWith(ChrW(31).ToString) Then
			strPath = strPath.Replace(ChrW(31).ToString, "")
		End If

		Return strPath
	End Function

	''' <summary>
	''' Splits at each " /" boundary. For example, " /port=COM1 /drivetestconfig=x" is first
	''' trimmed, and IndexOf(" /") returns 10, giving "/port=COM1". The remainder is trimmed to
	''' "/drivetestconfig=x", and because it has no further " /" it is added since it starts with
	''' "/". Input without the separator comes back as a single-element array holding the whole
	''' string.
	''' </summary>
	Private Function SplitCMDLineParameter(ByVal strCMDLineParameter As String, _
			Optional ByVal strAlternativSeparator As String = "") As String()

        Dim strSeperatedParam As String() = New String(-1) {}
        Dim strSplitCharacter As String = " /"
        If strAlternativSeparator <> "" Then strSplitCharacter = strAlternativSeparator

        If strCMDLineParameter.Contains(strSplitCharacter) = True Then
            Dim intIndex As Integer
            Dim sParam As String = String.Empty
            Dim bRunLoop As Boolean = True
            Dim oParamList As New ArrayList
            Dim strSpaces(0) As Char : strSpaces(0) = " "c

            strCMDLineParameter = strCMDLineParameter.TrimStart(strSpaces)
            While bRunLoop = True
                intIndex = strCMDLineParameter.IndexOf(strSplitCharacter)
                ' After TrimStart the text cannot start with the separator, so a positive index
                ' marks a real boundary. Trimming the remainder removes the space, so each later
                ' parameter begins with "/".
                If intIndex > 0 Then
					sParam = strCMDLineParameter.Substring(0, intIndex)
					strCMDLineParameter = strCMDLineParameter.Substring(intIndex, strCMDLineParameter.Length - intIndex)
					strCMDLineParameter = strCMDLineParameter.TrimStart(strSpaces)
                    oParamList.Add(sParam)
                Else
                    ' A trailing piece is kept only if it starts with "/". Any leading text before
                    ' the first switch is already taken by the first split.
                    If strCMDLineParameter.StartsWith("/") = True Then oParamList.Add(strCMDLineParameter)
                    bRunLoop = False
                End If
            End While
            strSeperatedParam = CType(oParamList.ToArray(GetType(String)), String())
        Else
			ReDim strSeperatedParam(0)
			strSeperatedParam(0) = strCMDLineParameter
        End If
        Return strSeperatedParam
	End Function

    ''' <summary>
    ''' Converts the enum to a non-negative exit code with Math.Abs, so a member with the value -3
    ''' exits with 3. Because ExitProcess follows, this call never returns to its caller.
    ''' </summary>
    Private Sub DoCloseCMD(ByVal intErrorLevel As enCommunicationErrors, Optional ByVal bMessagebox As Boolean = False)
		If bMessagebox Then
			MsgBox("Result: " & intErrorLevel.ToString & vbCrLf & "Error-Code " & CType(intErrorLevel, Long))
		End If
		ExitProcess(Math.Abs(CType(intErrorLevel, Long)))
	End Sub


	''' <summary>
	''' Help text for /help. StrDup(0, vbTab) yields an empty string, so those columns get no tab at
	''' all.
	''' </summary>
	Private Function GetHelpText() As String
		Dim sbHelpText As New StringBuilder
		sbHelpText.Append("Syntax:" & vbCrLf & vbCrLf)
		sbHelpText.Append("DriveTestClient.exe" & vbCrLf)
        sbHelpText.Append(StrDup(2, vbTab) & "/port=COM1  " & StrDup(1, vbTab) & "... sets COM-port to COM-Port 1" & vbCrLf)
		sbHelpText.Append(StrDup(2, vbTab) & "/drivetestconfig=""path to DriveTest test sequence file""" & vbCrLf)
		sbHelpText.Append(StrDup(2, vbTab) & "/drivetestlogpath=""alternative path to DriveTest log file""" & vbCrLf)
        sbHelpText.Append(StrDup(2, vbTab) & "/actuatorsernum=" & StrDup(0, vbTab) & """SerialNumberActuator1;SerNumAct2;SerNumAct3""" & vbCrLf)
		sbHelpText.Append(StrDup(2, vbTab) & "/startdtserver" & StrDup(1, vbTab) & "... starts DriveTest in server mode" & vbCrLf & StrDup(4, vbTab) & "or returns error if DT server is running." & vbCrLf)
        sbHelpText.Append(StrDup(2, vbTab) & "/stopmeasurement" & StrDup(0, vbTab) & "... immediately stops an active measurement" & vbCrLf)
		sbHelpText.Append(StrDup(2, vbTab) & "/exitdtserver" & StrDup(1, vbTab) & "... exit currently running DriveTest server" & vbCrLf & StrDup(4, vbTab) & "or returns error if no DT server is running" & vbCrLf)

		sbHelpText.Append(vbCrLf & vbCrLf)
		sbHelpText.Append("Example:" & vbCrLf)
		sbHelpText.Append("c:\DriveTestClient.exe /port=COM1 /drivetestconfig=""c:\testsequencefile.ldt""" & vbCrLf & vbCrLf)

        sbHelpText.Append("               " & "/port=COM1 " & StrDup(0, vbTab) & "... sets COM-port to COM-Port 1" & vbCrLf & vbCrLf)
		sbHelpText.Append("               " & "/drivetestconfig=""c:\testsequencefile.ldt"" " &
			vbCrLf & StrDup(3, vbTab) & "... path to test sequence file to run DT in cmdline mode" & vbCrLf & vbCrLf)

		sbHelpText.Append(vbCrLf & vbCrLf & "Note: Commands /startdtserver, /stopmeasurement and /exitdtserver can not be combined together or with any other measurement command" & vbCrLf)
		sbHelpText.Append(vbCrLf & "Note: DriveTest server starts automatically at first use of DriveTestClient for measurement if no DriveTest server is active" & vbCrLf & vbCrLf & vbCrLf)

		sbHelpText.Append("DriveTestClient.exe /help " & StrDup(1, vbTab) & "... to display this help page" & vbCrLf)
		sbHelpText.Append("DriveTestClient.exe /errorcodes " & StrDup(0, vbTab) & "... to display possible error/return codes" & vbCrLf)

		Return sbHelpText.ToString
	End Function

	''' <summary>
	''' Retries Connect every 500 ms. The number of tries is iTimeout / 500, rounded by CInt, e.g.
	''' 30000 gives 60 tries and 1250 gives 2. A timeout below 500 yields a single try. An
	''' echo round trip is required only when a retry connects; a first Connect that succeeds
	''' returns True without one.
	''' </summary>
	Private Function CheckConnectDTServerRunning(Optional ByVal iTimeout As Integer = 5000) As Boolean

		Dim bReturn As Boolean = False
		Dim iConnectTryInterval As Integer = 500
		' A Connect that succeeds on the first try returns at once. The retry loop below runs only
		' when it fails.
		bReturn = oNamedPipeClient.Connect
		Dim iConnectTryCount As Integer = CInt(IIf(iTimeout >= iConnectTryInterval, _
											CInt(iTimeout / iConnectTryInterval), 1))

		If Not bReturn Then
			For i As Integer = 0 To iConnectTryCount - 1 Step 1
				If Not bReturn Then
					bReturn = oNamedPipeClient.Connect
					If bReturn Then
						Dim oReceivedMessage As S_DTCMD = Nothing
						' A failed echo sets bReturn back to False without sleeping. The next
						' iteration then calls Connect again, so a failed echo uses up one of the
						' tries.
						bReturn = SendMessageWait(enCMD.CMD_ECHO, "", oReceivedMessage, iConnectTryInterval)
					Else
						System.Threading.Thread.Sleep(iConnectTryInterval)
					End If
				Else
					Exit For
				End If
			Next
		End If
		Return bReturn
	End Function

	Private Function GetMessageID() As String
		' The ID combines the pipe client's hash code with the incremented counter, for example
		' "12345.1" and then "12345.2". This keeps IDs distinct within this process.
		Return oNamedPipeClient.GetHashCode.ToString & "." & Interlocked.Increment(iMessageCounter).ToString
	End Function

	''' <summary>
	''' Wraps the command and data in an S_DTCMD with a fresh message ID before sending.
	''' </summary>
	Public Function SendMessageWait(ByVal oCMD As enCMD, ByVal strData As String, ByRef oReceivedMessage As S_DTCMD, Optional ByVal iTimeout As Integer = 1000) As Boolean
		Return SendMessageWait(New S_DTCMD(GetMessageID, oCMD, strData), oReceivedMessage, iTimeout)
	End Function

	''' <summary>
	''' Returns True only when a message with the same ID arrives within iTimeout. The reply is then
	''' handed back through oReceivedMessage. A send failure, a timeout or an exception returns
	''' False, and in those cases oReceivedMessage is not assigned here.
	''' </summary>
	Public Function SendMessageWait(ByVal oMessage As S_DTCMD, ByRef oReceivedMessage As S_DTCMD, Optional ByVal iTimeout As Integer = 1000) As Boolean
		If oMessage.Valid = False Then Return False

		' Holding the send lock for the whole wait lets only one request at a time use the shared
		' acknowledgement fields.
		SyncLock oSendMessageLockObject
			' The flags are set before SendMessage so a reply that arrives immediately is still
			' matched.
			bWaitForAcknowledge = True
			bAcknowledgmentReceived = False
			sWaitMessageID = oMessage.MessageID
			Try
				If Not oNamedPipeClient.SendMessage(oMessage.RawMessage) Then
					Return False
				Else
					Dim bTimedOut As Boolean = False
					Dim oPollingStartTime As DateTime = Now
					' Polls every 10 ms. The deadline is tested before each sleep, so the wait can
					' run about one interval past iTimeout. With 2500 ms that is about 250 polls.
					Do While Not bAcknowledgmentReceived And Not bTimedOut
						bTimedOut = Now >= oPollingStartTime.AddMilliseconds(iTimeout)
						System.Threading.Thread.Sleep(10)
					Loop
					If bAcknowledgmentReceived Then
						' The handler has already stored the reply under this ID, so removing it
						' here also keeps the dictionary from growing.
						DequeueReceivedMessage(oMessage.MessageID, oReceivedMessage)
					End If
					Return bAcknowledgmentReceived
				End If
			Catch ex As Exception
				Return False
			End Try
		End SyncLock
	End Function

	Public Function SendMessage(ByVal oDTCMD As enCMD) As Boolean
		Return SendMessage(oDTCMD, "")
	End Function

	''' <summary>
	''' Fire-and-forget send with no acknowledgement wait. The handler uses it to answer an
	''' unexpected command with CMD_INVALID.
	''' </summary>
	Public Function SendMessage(ByVal oDTCMD As enCMD, ByVal strData As String) As Boolean
		Return SendMessage(New S_DTCMD(GetMessageID, oDTCMD, strData))
	End Function

	Public Function SendMessage(ByVal oMessage As S_DTCMD) As Boolean
		Return oNamedPipeClient.SendMessage(oMessage.RawMessage)
	End Function

	''' <summary>
	''' Invalid messages are not stored and return False. A valid message replaces any earlier entry
	''' with the same ID.
	''' </summary>
	Private Function EnqueueReceivedMessage(ByVal oReceivedMessage As S_DTCMD) As Boolean
		If oReceivedMessage.Valid = True Then
			SyncLock oMessageQueueLockObject
				If oMessagesReceived.ContainsKey(oReceivedMessage.MessageID) Then oMessagesReceived.Remove(oReceivedMessage.MessageID)
				oMessagesReceived.Add(oReceivedMessage.MessageID, oReceivedMessage)
			End SyncLock
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Removes the entry as it is read, so each reply can be taken only once. An unknown ID returns
	''' False and leaves oReceivedMessage as Nothing.
	''' </summary>
	Private Function DequeueReceivedMessage(ByVal strMessageID As String, ByRef oReceivedMessage As S_DTCMD) As Boolean
		oReceivedMessage = Nothing
		SyncLock oMessageQueueLockObject
			If oMessagesReceived.ContainsKey(strMessageID) Then
				oReceivedMessage = oMessagesReceived.Item(strMessageID)
				oMessagesReceived.Remove(strMessageID)
				Return True
			Else
				oReceivedMessage = Nothing
				Return False
			End If
		End SyncLock
	End Function

	''' <summary>
	''' A lost pipe always releases Main's wait. Main then reports DTSERVER_DISCONNECTED_ERROR.
	''' </summary>
	Public Sub NamedPipeServerDisconnectedEvent()
		oClientServerState = ClientServerStateEnum.SERVER_DISCONNECTED
		oAutoResetEvent.Set()
	End Sub

    Public Sub NamedPipeMessageReceivedEvent(ByVal strReceivedMessage As String)
        SyncLock oRecieveMessageLockObject
            ' Assigning RawMessage fills the message fields. Anything not marked Valid is dropped
            ' silently.
            Dim oPackageReceived As New S_DTCMD
            oPackageReceived.RawMessage = strReceivedMessage
            If oPackageReceived.Valid Then
                EnqueueReceivedMessage(oPackageReceived)

                ' A message whose ID matches the pending request is treated only as the
                ' acknowledgement and returns early. That means it never changes
                ' oClientServerState or signals the event. A message with a different ID clears
                ' nothing and goes on to the dispatch below.
                If bWaitForAcknowledge Then
                    bAcknowledgmentReceived = bWaitForAcknowledge AndAlso (oPackageReceived.Valid And oPackageReceived.MessageID = sWaitMessageID)
                    bWaitForAcknowledge = bWaitForAcknowledge And Not bAcknowledgmentReceived
                    If bAcknowledgmentReceived Then Exit Sub
                End If

                Select Case oPackageReceived.DTCMD
                    ' Replies and plain status updates are ignored here, so they do not wake Main.
                    Case enCMD.CMD_INVALID, enCMD.CMD_ECHO_REPLY,
                        enCMD.CMD_DTCMD_ACCEPTED,
                        enCMD.CMD_STATUS_IDLE,
                        enCMD.CMD_STATUS_MEASUREMENT_IN_PROGRESS

                    ' Records the rejection and wakes Main, which maps MEASUREMENT_IN_PROGRESS to
                    ' GENERAL_ERROR.
                    Case enCMD.CMD_DTCMD_FAILED_MEASUREMENT_ALREADY_IN_PROGRESS
                        oClientServerState = ClientServerStateEnum.MEASUREMENT_IN_PROGRESS
                        oAutoResetEvent.Set()

                    Case enCMD.CMD_MEASUREMENT_FINISHED,
                        enCMD.CMD_STATUS_MEASUREMENT_FINISHED
                        ' The message is stored before the state changes and the event is set, so
                        ' Main finds oResultMessage filled in when it wakes.
                        oResultMessage = oPackageReceived
                        oClientServerState = ClientServerStateEnum.MEASUREMENT_FINISHED
                        oAutoResetEvent.Set()

                    Case enCMD.CMD_SERVER_DISCONNECTED
                        oClientServerState = ClientServerStateEnum.SERVER_DISCONNECTED
                        oAutoResetEvent.Set()

                    ' For any other command, CMD_INVALID is sent back and Main is woken without a
                    ' state change. With oClientServerState still IDLE, Main then reports
                    ' GENERAL_ERROR.
                    Case Else
                        SendMessage(enCMD.CMD_INVALID)
                        oAutoResetEvent.Set()
                End Select
            End If
        End SyncLock
    End Sub

End Module
