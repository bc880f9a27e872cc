' Runs as a command-line client that drives a DriveTest server hosted by the ConfigTool process
' over a named pipe, then ends the process with a result code. Main reads the pipe name and
' timeouts from settings and splits the command line into switches. It then prints help, launches
' ConfigTool for error codes, or connects to the pipe (starting ConfigTool in server mode when
' needed) to exit the server, stop a measurement, start the server or run a measurement. Requests
' go through SendMessageWait, which sends a message with a fresh ID and polls until the receive
' handler sees a reply with that ID and stores it for dequeueing. Other incoming messages update
' oClientServerState and signal oAutoResetEvent, which Main waits on to learn how a stop or
' measurement ended.
Imports System.IO
Imports GarroVik.NamedPipeHandler

Module StartModule

	''' <summary>
	''' States are written only by the two pipe event handlers and read by Main once oAutoResetEvent
	''' is signaled; IDLE is the start value and stays if the signal came from an unrecognised
	''' command.
	''' </summary>
	Private Enum ClientServerStateEnum
		IDLE
		SERVER_DISCONNECTED
		MEASUREMENT_IN_PROGRESS
		MEASUREMENT_FINISHED
	End Enum

	''' <summary>
	''' The name is matched against running processes to detect ConfigTool; the exe name is appended
	''' to the application base directory to launch it.
	''' </summary>
	Private Const C_CONFIGTOOL_NAME As String = "ConfigTool"
	Private Const C_CONFIGTOOL_EXE As String = "ConfigTool.exe"

	''' <summary>
	''' Settings key and fallback for the pipe name given to clsNamedPipeClient.
	''' </summary>
	Private Const C_APPSETTINGS_PIPENAME As String = "AppSettings_PipeName"
	Private Const C_DEFAULT_PIPENAME As String = "LDDriveTestPipe"

	''' <summary>
	''' Settings keys for the timeouts; all values are milliseconds, and a missing, unreadable, zero
	''' or negative setting falls back to the matching default below.
	''' </summary>
	Private Const C_APPSETTINGS_DTServerStartTimeout As String = "AppSettings_DTServerStart_Timeout"
	Private Const C_APPSETTINGS_DTServerCMDTimeout As String = "AppSettings_DTServerCMD_Timeout"

	Private Const C_APPSETTINGS_DTServerSTOPCMDTimeout As String = "AppSettings_DTServerStopCMD_Timeout"
	Private Const C_APPSETTINGS_DTServerEXITCMDTimeout As String = "AppSettings_DTServerExitCMD_Timeout"

	''' <summary>
	''' 30000 ms for server start gives 60 connect tries of 500 ms in CheckConnectDTServerRunning;
	''' 2500 ms bounds ordinary commands.
	''' </summary>
	Private Const C_DEFAULT_DTSERVER_START_TIMEOUT As Integer = 30000
	Private Const C_DEFAULT_DTSERVER_CMD_TIMEOUT As Integer = 2500

	''' <summary>
	''' 5000 ms is also the probe timeout when a ConfigTool process already exists, giving 10
	''' connect tries.
	''' </summary>
	Private Const C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT As Integer = 5000
	Private Const C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT As Integer = 10000

#Disable Warning IDE1006 ' Benennungsstile: Field names should begin with Upper case
	Private strCommandLine As String
	Private oNamedPipeClient As clsNamedPipeClient
	Private oAutoResetEvent As Threading.AutoResetEvent

	Private strNamedPipeName As String = C_DEFAULT_PIPENAME
#Disable Warning IDE0044 ' "Nur-Lese-Feld aufschreiben" hinzufügen
	Private iDTServerStartTimeout As Integer = C_DEFAULT_DTSERVER_START_TIMEOUT
	Private iDTServerCMDTimeout As Integer = C_DEFAULT_DTSERVER_CMD_TIMEOUT

	Private iDTServerSTOPCMDTimeout As Integer = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
	Private iDTServerEXITCMDTimeout As Integer = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT
#Enable Warning IDE0044 ' "Nur-Lese-Feld aufschreiben" hinzufügen

	Private bMessagebox As Boolean = False
	Private bShowHelp As Boolean = False
	Private bShowErrorCodes As Boolean = False
	Private bStartDTServer As Boolean = False
	Private bExitDTServer As Boolean = False
	Private bStopMeasurement As Boolean = False
	Private sWaitMessageID As String = ""
	''' <summary>
	''' Incremented atomically by GetMessageID so each request in this run gets a distinct suffix.
	''' </summary>
	Private iMessageCounter As Integer = 0

	''' <summary>
	''' Handshake between SendMessageWait, which sets these and sWaitMessageID before sending, and
	''' NamedPipeMessageReceivedEvent, which sets bAcknowledgmentReceived when a reply carries
	''' sWaitMessageID; only one ID is held, so only one request may wait at a time.
	''' </summary>
	Private bWaitForAcknowledge As Boolean = False
	Private bAcknowledgmentReceived As Boolean = False
	''' <summary>
	''' Last finished-measurement message from the receive handler; Main parses its Data once the
	''' state is MEASUREMENT_FINISHED.
	''' </summary>
	Private oResultMessage As New clsDTCMD.S_DTCMD

	''' <summary>
	''' Replies keyed by message ID, filled by EnqueueReceivedMessage and emptied by
	''' DequeueReceivedMessage, both under oMessageQueueLockObject.
	''' </summary>
	Private ReadOnly oMessagesReceived As New Generic.Dictionary(Of String, clsDTCMD.S_DTCMD)

	Private ReadOnly oMessageQueueLockObject As New Object
	Private ReadOnly oSendMessageLockObject As New Object
	Private ReadOnly oRecieveMessageLockObject As New Object
	''' <summary>
	''' Written by the handlers on the pipe's callback thread and read by Main after the event is
	''' signaled.
	''' </summary>
	Private oClientServerState As ClientServerStateEnum = ClientServerStateEnum.IDLE
#Enable Warning IDE1006 ' Benennungsstile: Field names should begin with Upper case
	Sub Main()
		Dim iResultState As enCommunicationErrors = enCommunicationErrors.OK
		Dim strCMDParameters As String()
		Dim strParameter As String = ""
		Dim oCMDParameterList As New Generic.List(Of String)
		Try
			Dim strFullQualifiedPathToConfigTool As String = Environment.CurrentDirectory + C_CONFIGTOOL_EXE
			' The base directory ends with a separator, so this gives a full path next to the
			' client executable and replaces the working-directory value computed just before.
			strFullQualifiedPathToConfigTool = AppDomain.CurrentDomain.BaseDirectory + C_CONFIGTOOL_EXE
			Try
				' A missing key or failed conversion throws into the Catch and keeps the default;
				' VB compares an empty string equal to Nothing, so an empty setting keeps the
				' default too.
				Dim strPipeName As String = My.Settings.Item(C_APPSETTINGS_PIPENAME)
				If strPipeName <> Nothing Then
					strNamedPipeName = strPipeName
				End If
			Catch ex As Exception
				strNamedPipeName = C_DEFAULT_PIPENAME
			End Try
			Try
				' The setting is converted implicitly to Integer; a non-numeric value throws into
				' the Catch, and 0 or negative is replaced, so retry counts and waits never start
				' from a non-positive timeout.
				iDTServerStartTimeout = My.Settings.Item(C_APPSETTINGS_DTServerStartTimeout)
				If iDTServerStartTimeout <= 0 Then iDTServerStartTimeout = C_DEFAULT_DTSERVER_START_TIMEOUT
			Catch ex As Exception
				iDTServerStartTimeout = C_DEFAULT_DTSERVER_START_TIMEOUT
			End Try
			Try
				iDTServerCMDTimeout = My.Settings.Item(C_APPSETTINGS_DTServerCMDTimeout)
				If iDTServerCMDTimeout <= 0 Then iDTServerCMDTimeout = C_DEFAULT_DTSERVER_CMD_TIMEOUT
			Catch ex As Exception
				iDTServerCMDTimeout = C_DEFAULT_DTSERVER_CMD_TIMEOUT
			End Try
			Try
				iDTServerSTOPCMDTimeout = My.Settings.Item(C_APPSETTINGS_DTServerSTOPCMDTimeout)
				If iDTServerSTOPCMDTimeout <= 0 Then iDTServerSTOPCMDTimeout = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
			Catch ex As Exception
				iDTServerSTOPCMDTimeout = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT
			End Try
			Try
				iDTServerEXITCMDTimeout = My.Settings.Item(C_APPSETTINGS_DTServerEXITCMDTimeout)
				If iDTServerEXITCMDTimeout <= 0 Then iDTServerEXITCMDTimeout = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT
			Catch ex As Exception
				iDTServerEXITCMDTimeout = C_DEFAULT_DTSERVER_EXITCMD_TIMEOUT
			End Try

			' Splitting at " /" keeps spaces inside values, e.g. /port=COM1 /drivetestconfig="c:\a
			' b.ldt" gives two tokens.
			strCMDParameters = SplitCMDLineParameter(Command)
			oCMDParameterList = New Generic.List(Of String)

			' An empty command line yields one empty token, so the process exits at once with
			' USER_CANCEL; DoCloseCMD never returns.
			If strCMDParameters.Length > 0 AndAlso strCMDParameters(0) <> "" Then
				For Each sParameter As String In strCMDParameters
					strParameter = ""

					' For "/port=COM1" the name is "/port", which no Case matches, so the whole
					' token goes to oCMDParameterList; "/port=" with nothing after "=" is turned
					' into "/help".
					Dim iIndex As Integer = sParameter.IndexOf("=") ' First index is also last index!
					If iIndex > 0 Then ' Value with "=" which is not partial filename
						strParameter = sParameter.Substring(0, iIndex)
						strParameter = strParameter.TrimEnd(" ")

						If sParameter.Length - iIndex - 1 > 0 Then
							Dim strValue As String = sParameter.Substring(iIndex + 1, sParameter.Length - iIndex - 1)
							strValue = strValue.TrimEnd(" ")
						Else
							strParameter = "/help" ' Show help/syntax -> something missing (path? value?)
						End If
					Else
						strParameter = sParameter
					End If
					' Matching is case-insensitive and several switches may be set together; the
					' If chain below gives precedence to help, then error codes, exit, stop,
					' start, and finally a measurement.
					Select Case strParameter.ToLower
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
							oCMDParameterList.Add(sParameter)
					End Select
				Next
			Else
				DoCloseCMD(enCommunicationErrors.USER_CANCEL)
			End If

			If bShowHelp Then
				Console.WriteLine(GetHelpText())
				DoCloseCMD(enCommunicationErrors.OK)
			ElseIf bShowErrorCodes Then
				' ConfigTool is run with /errorcodes, and its own exit code becomes this process's
				' exit code.
				If File.Exists(strFullQualifiedPathToConfigTool) Then
					Dim oConfigToolProcess As Process = Process.Start(New ProcessStartInfo(strFullQualifiedPathToConfigTool) With {.Arguments = "/errorcodes",
				  .UseShellExecute = True})
					oConfigToolProcess.WaitForExit()
					DoCloseCMD(oConfigToolProcess.ExitCode)
				Else
					DoCloseCMD(enCommunicationErrors.FILE_NOT_FOUND_ERROR)
				End If
			Else
				oNamedPipeClient = New NamedPipeHandler.clsNamedPipeClient(strNamedPipeName)
				AddHandler oNamedPipeClient.eMessageReceivedEvent, AddressOf NamedPipeMessageReceivedEvent
				AddHandler oNamedPipeClient.eServerDisconnectedEvent, AddressOf NamedPipeServerDisconnectedEvent
				Dim oConfigToolProcesses As Process() = Process.GetProcessesByName(C_CONFIGTOOL_NAME)

				Dim bConfigRunning As Boolean = False
				' Finding a ConfigTool process only makes the server possible; the pipe is then
				' probed with the 5000 ms default, not the stop setting.
				If oConfigToolProcesses Is Nothing OrElse oConfigToolProcesses.Length > 0 Then
					For Each oProcess As Process In oConfigToolProcesses
						bConfigRunning = True
						Exit For
					Next
				End If
				' Created signaled and reset at once, so it starts unsignaled and only the pipe
				' event handlers release the waits below.
				oAutoResetEvent = New Threading.AutoResetEvent(True)
				oAutoResetEvent.Reset()
				If bConfigRunning Then
					bConfigRunning = CheckConnectDTServerRunning(C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT)
				End If
				If bExitDTServer Then
					If Not bConfigRunning Then
						iResultState = enCommunicationErrors.SERVER_NOT_RUNNING_ERROR
					Else
						Dim oReceivedMessage As New clsDTCMD.S_DTCMD
						' Success only means the exit command got a reply with the same ID within
						' iDTServerEXITCMDTimeout.
						If SendMessageWait(clsDTCMD.enCMD.CMD_EXITDTSERVER, "", oReceivedMessage, iDTServerEXITCMDTimeout) Then
							iResultState = enCommunicationErrors.OK
						Else
							iResultState = enCommunicationErrors.SERVER_CONNECTION_ERROR
						End If
					End If
				ElseIf bStopMeasurement Then
					If Not bConfigRunning Then
						iResultState = enCommunicationErrors.USER_CANCEL
					Else
						Dim oReceivedMessage As New clsDTCMD.S_DTCMD
						If SendMessageWait(clsDTCMD.enCMD.CMD_STOPMEASUREMENT, "", oReceivedMessage, iDTServerSTOPCMDTimeout) Then
							' Waits in 100 ms slices with no upper bound until a handler reports a
							' finished measurement, a quit or a disconnect.
							While Not oAutoResetEvent.WaitOne(100, True)
							End While
							iResultState = enCommunicationErrors.OK
						Else
							iResultState = enCommunicationErrors.SERVER_CONNECTION_ERROR
						End If
					End If

				ElseIf bStartDTServer Then
					If Not bConfigRunning Then
						If File.Exists(strFullQualifiedPathToConfigTool) Then
							Dim oConfigProcess = Process.Start(New ProcessStartInfo(strFullQualifiedPathToConfigTool) With {.Arguments = "/dtserver",
							.UseShellExecute = True})
							' WaitForInputIdle only waits for the process's message loop; the pipe
							' may still be closed, so CheckConnectDTServerRunning retries for up
							' to iDTServerStartTimeout.
							oConfigProcess.WaitForInputIdle()
							bConfigRunning = CheckConnectDTServerRunning(iDTServerStartTimeout)
							If bConfigRunning Then
								iResultState = enCommunicationErrors.OK
							Else
								iResultState = enCommunicationErrors.SERVER_CONNECTION_ERROR
							End If
						Else
							iResultState = enCommunicationErrors.FILE_NOT_FOUND_ERROR
						End If
					Else
						iResultState = enCommunicationErrors.SERVER_ALREADY_RUNNING_ERROR
					End If

				Else
					Dim strCMDParameter As String = String.Join(" ", oCMDParameterList.ToArray())
					If Not bConfigRunning Then
						If File.Exists(strFullQualifiedPathToConfigTool) Then
							Dim oConfigProcess = Process.Start(New ProcessStartInfo(strFullQualifiedPathToConfigTool) With {.Arguments = "/dtserver",
							.UseShellExecute = True})
							oConfigProcess.WaitForInputIdle()
							bConfigRunning = CheckConnectDTServerRunning(iDTServerStartTimeout)
						Else
							' This code survives because the ElseIf at the end of the branch only
							' overwrites OK.
							iResultState = enCommunicationErrors.FILE_NOT_FOUND_ERROR
						End If
					End If

					If bConfigRunning Then
						Dim oReceivedMessage As New clsDTCMD.S_DTCMD
						' The full raw command line is forwarded as data, so the server receives
						' the same switches and paths.
						If SendMessageWait(clsDTCMD.enCMD.CMD_STARTDTSERVERMEASUREMENT, Command, oReceivedMessage, iDTServerCMDTimeout) Then
							' The acknowledgment only confirms the start; the outcome arrives
							' later as a separate event handled by NamedPipeMessageReceivedEvent.
							If oReceivedMessage.Valid AndAlso oReceivedMessage.DTCMD = clsDTCMD.enCMD.LG_EVENT_STARTDTSERVERMEASUREMENT_ACKNOWLEDGE Then
								Do Until oAutoResetEvent.WaitOne(1000, True)
									Threading.Thread.Sleep(1)
								Loop
								' IDLE here means the signal came from an unrecognised command,
								' and MEASUREMENT_IN_PROGRESS means the server reported a busy
								' task; both map to GENERAL_ERROR.
								Select Case oClientServerState
									Case ClientServerStateEnum.IDLE
										iResultState = enCommunicationErrors.GENERAL_ERROR
									Case ClientServerStateEnum.MEASUREMENT_FINISHED
										If oResultMessage.Valid Then
											Select Case oResultMessage.DTCMD
												Case clsDTCMD.enCMD.LG_EVENT_CONFIGTOOL_FINISHED_SUCCESS, clsDTCMD.enCMD.LG_EVENT_CONFIGTOOL_FINISHED
													Try
														' Enum.Parse accepts either an enCommunicationErrors
														' name or its numeric value; a string it cannot
														' parse falls into the Catch, which asks the server
														' once to resend the result.
														iResultState = CType([Enum].Parse(GetType(enCommunicationErrors), oResultMessage.Data), enCommunicationErrors)
													Catch ex As Exception
														oReceivedMessage = New clsDTCMD.S_DTCMD
														If SendMessageWait(clsDTCMD.enCMD.LG_EVENT_REQUESTSTARTDTSERVERMEASUREMENTRESULT, "", oReceivedMessage, iDTServerCMDTimeout) Then
															If oReceivedMessage.Valid Then
																' On this retry only LG_EVENT_CONFIGTOOL_FINISHED is
																' accepted; the success variant counts as invalid
																' data.
																Select Case oReceivedMessage.DTCMD
																	Case clsDTCMD.enCMD.LG_EVENT_CONFIGTOOL_FINISHED
																		Try
																			iResultState = CType([Enum].Parse(GetType(enCommunicationErrors), oReceivedMessage.Data), enCommunicationErrors)
																		Catch exp As Exception
																			iResultState = enCommunicationErrors.SERVER_INVALID_DATA_ERROR
																		End Try
																	Case Else
																		iResultState = enCommunicationErrors.SERVER_INVALID_DATA_ERROR
																End Select
															Else
																iResultState = enCommunicationErrors.SERVER_INVALID_DATA_ERROR
															End If
														Else
															iResultState = enCommunicationErrors.SERVER_SEND_ERROR
														End If
													End Try
												Case Else
													iResultState = enCommunicationErrors.SERVER_INVALID_DATA_ERROR
											End Select
										Else
											iResultState = enCommunicationErrors.SERVER_SEND_ERROR
										End If
									Case ClientServerStateEnum.MEASUREMENT_IN_PROGRESS
										iResultState = enCommunicationErrors.GENERAL_ERROR
									Case ClientServerStateEnum.SERVER_DISCONNECTED
										iResultState = enCommunicationErrors.SERVER_DISCONNECTED_ERROR
									Case Else
										iResultState = enCommunicationErrors.GENERAL_ERROR
								End Select
							ElseIf oReceivedMessage.Valid AndAlso oReceivedMessage.DTCMD = clsDTCMD.enCMD.LG_EVENT_DTSERVER_TASK_IN_PROGRESS_ERROR Then
								iResultState = enCommunicationErrors.SERVER_TASK_IN_PROGRESS_ERROR
							Else
								iResultState = enCommunicationErrors.SERVER_SEND_ERROR
							End If
						Else
							iResultState = enCommunicationErrors.SERVER_CONNECTION_ERROR
						End If
						oNamedPipeClient.Disconnect()
					ElseIf iResultState = enCommunicationErrors.OK Then
						iResultState = enCommunicationErrors.SERVER_CONNECTION_ERROR
					End If

				End If
			End If
		Catch oWin32Exception As ComponentModel.Win32Exception
			iResultState = enCommunicationErrors.GENERAL_ERROR
		Catch exp As Exception
			iResultState = enCommunicationErrors.GENERAL_ERROR
		End Try
		' bMessagebox additionally shows the result in a dialog before the process ends.
		DoCloseCMD(iResultState, bMessagebox)
	End Sub

	''' <summary>
	''' Quotes are removed only when the value starts with that quote, and then every occurrence
	''' goes, e.g. "c:\a b" becomes c:\a b; double quotes are handled before single quotes.
	''' </summary>
	Public Function CleanCMDLineParameter(ByVal strPath As String) As String
		If strPath.StartsWith("""") Then
			strPath = strPath.Replace("""", "")
		End If
		If strPath.StartsWith("'") Then
			strPath = strPath.Replace("'", "")
		End If
		Return strPath
	End Function

	''' <summary>
	''' Cuts before each separator and trims the leading spaces of the rest, so each later token
	''' starts with "/"; a string without the separator comes back whole as one token. With two
	''' spaces, "/a  /b" gives "/a " with one trailing space, which then matches no switch.
	''' </summary>
	Private Function SplitCMDLineParameter(ByVal strCMDLineParameter As String, Optional strAlternativSeparator As String = "") As String()
		Dim strParams As String() = {}
		Dim strSeparator As String = " /"

		If strAlternativSeparator <> "" Then
			strSeparator = strAlternativSeparator
		End If

		If strCMDLineParameter.Contains(strSeparator) Then
			Dim iIndexOfSeparator As Integer
			Dim strParam As String = String.Empty
			Dim bContinue As Boolean = True

			Dim oCMDList As New ArrayList
			Dim oSeparator As Char() = {" "}
			strCMDLineParameter = strCMDLineParameter.TrimStart(oSeparator)
			While bContinue
				iIndexOfSeparator = strCMDLineParameter.IndexOf(strSeparator)
				' The remainder is always trimmed, so the separator cannot sit at index 0; any
				' other miss means the remainder is the last token.
				If iIndexOfSeparator > 0 Then ' Parameter found
					strParam = strCMDLineParameter.Substring(0, iIndexOfSeparator)
					strCMDLineParameter = strCMDLineParameter.Substring(iIndexOfSeparator, strCMDLineParameter.Length - iIndexOfSeparator)
					strCMDLineParameter = strCMDLineParameter.TrimStart(oSeparator)
					oCMDList.Add(strParam)
				Else
					If strCMDLineParameter.StartsWith("/") Then
						oCMDList.Add(strCMDLineParameter)
					End If
					bContinue = False
				End If
			End While

			strParams = oCMDList.ToArray(GetType(String))
		Else
			ReDim strParams(0)
			strParams(0) = strCMDLineParameter
		End If

		Return strParams
	End Function


	''' <summary>
	''' kernel32 ExitProcess ends the whole process at once with the given code, so nothing after a
	''' DoCloseCMD call runs.
	''' </summary>
	Public Declare Sub ExitProcess Lib "kernel32" (ByVal Errorlevel As Long)

	''' <summary>
	''' The exit code is the absolute enum value, e.g. a value of -4 exits with 4; the dialog shows
	''' the enum name and its signed number.
	''' </summary>
	Private Sub DoCloseCMD(ByVal intErrorLevel As enCommunicationErrors, Optional bMessagebox As Boolean = False)
		If bMessagebox Then
			MsgBox("Result: " + intErrorLevel.ToString() + vbCrLf + "Error-Code " & intErrorLevel)
		End If
		ExitProcess(Math.Abs(intErrorLevel))

	End Sub

	''' <summary>
	''' Static text; Main prints it to the console for /help and exits with OK.
	''' </summary>
	Private Function GetHelpText() As String
			Dim strHelp As New Text.StringBuilder()
			strHelp.Append("Syntax:" + vbCrLf + vbCrLf)
			strHelp.Append("DriveTestClient.exe" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/port=COM1  " + New String(vbTab, 1) + "... sets COM-port to COM-Port 1" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/drivetestconfig=""path to DriveTest test sequence file""" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/drivetestlogpath=""alternative path to DriveTest log file""" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/actuatorsernum=" + New String(vbTab, 0) + """SerialNumberActuator1;SerNumAct2;SerNumAct3""" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/startdtserver" + New String(vbTab, 1) + "... starts DriveTest in server mode" + vbCrLf +
											 New String(vbTab, 4) + "or returns error if DT server is running." + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/stopmeasurement" + New String(vbTab, 0) + "... immediately stops an active measurement" + vbCrLf)
			strHelp.Append(New String(vbTab, 2) + "/exitdtserver" + New String(vbTab, 1) + "... exit currently running DriveTest server" + vbCrLf +
											 New String(vbTab, 4) + "or returns error if no DT server is running." + vbCrLf)
			strHelp.Append(vbCrLf + vbCrLf)
			strHelp.Append("Example:" + vbCrLf)
			strHelp.Append("c:\DriveTestClient.exe /port=COM1 /drivetestconfig=""c:\testsequencefile.ldt""" + vbCrLf + vbCrLf)
			strHelp.Append("               /port=COM1 " + New String(vbTab, 0) + "... sets COM-port to COM-Port 1" + vbCrLf + vbCrLf)
			strHelp.Append("               /drivetestconfig=""c:\testsequencefile.ldt"" " + vbCrLf +
											New String(vbTab, 3) + "... path to test sequence file to run DT in cmdline mode" + vbCrLf + vbCrLf)
			strHelp.Append(vbCrLf + vbCrLf + "Note: Commands /startdtserver, /stopmeasurement and /exitdtserver" +
											" can not be combined together or with any other measurement command" + vbCrLf)
			strHelp.Append(vbCrLf + "Note: DriveTest server starts automatically at first use of DriveTestClient for measurement" +
											" if no DriveTest server is active" + vbCrLf + vbCrLf + vbCrLf)
			strHelp.Append("DriveTestClient.exe /help " + New String(vbTab, 1) + "... to display this help page" + vbCrLf)
			strHelp.Append("DriveTestClient.exe /errorcodes " + New String(vbTab, 0) + "... to display possible error/return codes" + vbCrLf)

			Return strHelp.ToString()
	End Function
	''' <summary>
	''' Returns True when the pipe connects. After a failed first attempt it retries Connect every
	''' 500 ms, and a later connect counts only if a CMD_CHECKSTATUS round trip answers within 500
	''' ms; an immediate first connect is accepted without a status check.
	''' </summary>
	Private Function CheckConnectDTServerRunning(Optional ByVal iTimeout As Integer = C_DEFAULT_DTSERVER_STOPCMD_TIMEOUT) As Boolean
		Dim bConfigRunning As Boolean = False
		Dim iNPTimeout As Integer = 500
		' If DTServer is running and pipe is open, than the connect request should return immediately
		bConfigRunning = oNamedPipeClient.Connect()
		' The retry count is the timeout in 500 ms steps. 30000 gives 60 tries and 5000 gives 10.
		' A timeout below 500 gives one try.
		Dim iNPRetries As Integer = CInt(IIf(iTimeout >= iNPTimeout, CInt(iTimeout / iNPTimeout), 1))

		If Not bConfigRunning Then
			' We wait until messagepipe of DTServer is opend 
			Dim i As Integer = 0
			While Not bConfigRunning And i < iNPRetries 'Exit for wird wegen bConfigRunning aufgehoben
				bConfigRunning = oNamedPipeClient.Connect()
				If bConfigRunning Then
					' If open, send a message to check if pipe communication works
					Dim oReceivedMessage As New clsDTCMD.S_DTCMD
					' A failed status check leaves bConfigRunning False, so the loop tries again
					' at once without the 500 ms sleep.
					bConfigRunning = SendMessageWait(clsDTCMD.enCMD.CMD_CHECKSTATUS, "", oReceivedMessage, iNPTimeout)
				Else
					System.Threading.Thread.Sleep(500)
				End If
				i += 1
			End While
		End If
		Return bConfigRunning
	End Function
	''' <summary>
	''' The prefix is the pipe client's hash code and the suffix the atomically incremented counter,
	''' e.g. 12345.1 then 12345.2, so IDs do not repeat within one run.
	''' </summary>
	Private Function GetMessageID() As String
		Return oNamedPipeClient.GetHashCode & "." & Threading.Interlocked.Increment(iMessageCounter)
	End Function
	Public Function SendMessageWait(ByVal oCMD As clsDTCMD.enCMD, ByVal strData As String,
																	ByRef oReceivedMessage As clsDTCMD.S_DTCMD, Optional ByVal iTimeout As Integer = 1000) As Boolean
		' Wraps the command and data into a message with a new ID and waits on it like the
		' overload below.
		Return SendMessageWait(New clsDTCMD.S_DTCMD(GetMessageID(), oCMD, strData), oReceivedMessage, iTimeout)
	End Function
	''' <summary>
	''' Polls every 10 ms, so a 2500 ms timeout allows about 250 checks; on success the reply is
	''' taken from oMessagesReceived, and on timeout, send failure, exception or an invalid message
	''' it returns False and leaves oReceivedMessage as passed in.
	''' </summary>
	Public Function SendMessageWait(ByVal oMessage As clsDTCMD.S_DTCMD,
																	ByRef oReceivedMessage As clsDTCMD.S_DTCMD, Optional ByVal iTimeout As Integer = 1000) As Boolean
		If oMessage.Valid Then
			' The flags and awaited ID are set under the lock before sending, so a reply that
			' arrives on the pipe's thread before polling begins is still matched.
			SyncLock oSendMessageLockObject
				bWaitForAcknowledge = True
				bAcknowledgmentReceived = False
				sWaitMessageID = oMessage.MessageID
				Try
					If oNamedPipeClient.SendMessage(oMessage.RawMessage) Then
						Dim bTimeout As Boolean = False
						Dim dtStartTime As DateTime = Now
						Do Until bAcknowledgmentReceived Or bTimeout
							bTimeout = Now >= dtStartTime.AddMilliseconds(iTimeout)
							Threading.Thread.Sleep(10)
						Loop
						If bAcknowledgmentReceived Then
							DequeueReceivedMessage(oMessage.MessageID, oReceivedMessage)
						End If
						Return bAcknowledgmentReceived
					Else
						Return False
					End If
				Catch exp As Exception
					Return False
				End Try
			End SyncLock
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Sends without waiting for a reply; the receive handler uses this to answer unrecognised
	''' commands.
	''' </summary>
	Public Function SendMessage(ByVal oDTCMD As clsDTCMD.enCMD) As Boolean
		Return SendMessage(oDTCMD, "")
	End Function

	Public Function SendMessage(ByVal oDTCMD As clsDTCMD.enCMD, ByVal strData As String) As Boolean
		Return SendMessage(New clsDTCMD.S_DTCMD(GetMessageID(), oDTCMD, strData))
	End Function

	Public Function SendMessage(ByVal oMessage As clsDTCMD.S_DTCMD) As Boolean
		Return oNamedPipeClient.SendMessage(oMessage.RawMessage)
	End Function
	''' <summary>
	''' Invalid messages are dropped; a message whose ID is already stored replaces the earlier one,
	''' so the latest reply wins.
	''' </summary>
	Private Function EnqueueReceivedMessage(ByVal oReceivedMessage As clsDTCMD.S_DTCMD) As Boolean
		If oReceivedMessage.Valid Then
			SyncLock oMessageQueueLockObject
				If oMessagesReceived.ContainsKey(oReceivedMessage.MessageID) Then
					oMessagesReceived.Remove(oReceivedMessage.MessageID)
				End If
				oMessagesReceived.Add(oReceivedMessage.MessageID, oReceivedMessage)
			End SyncLock
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Removes the entry so each reply is handed out once; when the ID is absent it returns False
	''' with an empty S_DTCMD.
	''' </summary>
	Private Function DequeueReceivedMessage(ByVal strMessageID As String, ByRef oReceivedMessage As clsDTCMD.S_DTCMD) As Boolean
		oReceivedMessage = New clsDTCMD.S_DTCMD
		SyncLock oMessageQueueLockObject
			If oMessagesReceived.ContainsKey(strMessageID) Then
				oReceivedMessage = oMessagesReceived.Item(strMessageID)
				oMessagesReceived.Remove(strMessageID)
				Return True
			Else
				oReceivedMessage = New clsDTCMD.S_DTCMD
				Return False
			End If
		End SyncLock
	End Function

	''' <summary>
	''' The state is written before Set so Main, on waking, reads SERVER_DISCONNECTED and maps it to
	''' SERVER_DISCONNECTED_ERROR.
	''' </summary>
	Public Sub NamedPipeServerDisconnectedEvent()
		oClientServerState = ClientServerStateEnum.SERVER_DISCONNECTED
		oAutoResetEvent.Set()
	End Sub

	Public Sub NamedPipeMessageReceivedEvent(ByVal strReceivedMessage As String)
		' The lock serializes overlapping deliveries, so the handshake flags and state are updated
		' by one message at a time.
		SyncLock oRecieveMessageLockObject
			Dim oReceivedMessage As New clsDTCMD.S_DTCMD
			oReceivedMessage.RawMessage = strReceivedMessage
			If oReceivedMessage.Valid Then
				' Stored before the acknowledgment flag is set, so SendMessageWait finds the reply
				' as soon as it sees the flag.
				EnqueueReceivedMessage(oReceivedMessage)

				' A reply with the awaited ID ends the handshake and returns early, so request
				' replies never change oClientServerState; any other message falls through even
				' while a request is pending.
				If bWaitForAcknowledge Then
					bAcknowledgmentReceived = bWaitForAcknowledge AndAlso oReceivedMessage.Valid And oReceivedMessage.MessageID = sWaitMessageID
					bWaitForAcknowledge = bWaitForAcknowledge And Not bAcknowledgmentReceived
					If bAcknowledgmentReceived Then
						Exit Sub
					End If
				End If

				' Each case writes the state and result before Set, so Main reads them only after
				' waking.
				Select Case oReceivedMessage.DTCMD
					Case clsDTCMD.enCMD.CMD_UNKNOWN, clsDTCMD.enCMD.CMD_READY_TO_RECEIVE, clsDTCMD.enCMD.LG_EVENT_STARTDTSERVERMEASUREMENT_ACKNOWLEDGE, clsDTCMD.enCMD.CMD_SERVER_CONNECTED, clsDTCMD.enCMD.CMD_SERVER_DISCONNECTED
						'Reserved for future use
					Case clsDTCMD.enCMD.LG_EVENT_CONFIGTOOL_FINISHED_SUCCESS
						oResultMessage = oReceivedMessage
						oClientServerState = ClientServerStateEnum.MEASUREMENT_FINISHED
						oAutoResetEvent.Set()
					Case clsDTCMD.enCMD.LG_EVENT_DTSERVER_TASK_IN_PROGRESS_ERROR
						oClientServerState = ClientServerStateEnum.MEASUREMENT_IN_PROGRESS
						oAutoResetEvent.Set()
					Case clsDTCMD.enCMD.LG_EVENT_CONFIGTOOL_FINISHED
						oResultMessage = oReceivedMessage
						oClientServerState = ClientServerStateEnum.MEASUREMENT_FINISHED
						oAutoResetEvent.Set()
					Case clsDTCMD.enCMD.LG_EVENT_QUIT_MEASUREMENT
						oClientServerState = ClientServerStateEnum.SERVER_DISCONNECTED
						oAutoResetEvent.Set()
					Case Else
						' Unrecognised commands are answered with CMD_UNKNOWN and still release
						' Main's wait with the state unchanged, which for a measurement still IDLE
						' yields GENERAL_ERROR.
						SendMessage(clsDTCMD.enCMD.CMD_UNKNOWN)
						oAutoResetEvent.Set()
				End Select
			Else
				' Do not process invalid message
			End If
		End SyncLock
	End Sub

End Module
