Imports System.Net
Imports System.Net.Sockets

Public Class LoggingTests

    ''' <summary>
    ''' Every entry gets status FAILURE and details of "details of " plus the message, which the
    ''' assertions below look for.
    ''' </summary>
    Private Shared Function NewLog(type As enLogType, message As String) As clsGeneralLog
        Dim oLog As New clsGeneralLog
        oLog.init(type, enLogStatus.FAILURE, message, "details of " & message, False)
        Return oLog
    End Function

    ''' <summary>
    ''' A GUID in "N" format (32 hex digits, no hyphens) keeps separate tests and repeated runs from
    ''' sharing a file.
    ''' </summary>
    Private Shared Function TempFile(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "garrovik_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>Collects what clsDBLogger inserts.</summary>
    Private Class ListDB
        Implements IDB
        ''' <summary>
        ''' Each inserted object is kept in call order, and insert always reports success.
        ''' </summary>
        Public ReadOnly Items As New List(Of Object)
        Public Function insert(Of T)(oDataObject As T) As Boolean Implements IDB.insert
            Items.Add(oDataObject)
            Return True
        End Function
    End Class

    <Fact>
    Public Sub FileLoggerAppendsOneFormattedLinePerEntry()
        Dim strFile = TempFile(".log")
        Dim oLogger As New clsFileLogger(strFile)
        oLogger.Log(NewLog(enLogType.ERROR, "first"))
        oLogger.Log(NewLog(enLogType.WARNING, "second"))
        Dim lines = File.ReadAllLines(strFile)
        ' Two Log calls give exactly two lines, so the file logger appends one line per entry and
        ' writes no header.
        Assert.Equal(2, lines.Length)
        ' Each line holds status, type, application, message and details in that order. ConfigTool
        ' appears as the application although the entry never sets one.
        Assert.Contains("FAILURE ERROR ConfigTool first details of first", lines(0))
        Assert.Contains("WARNING ConfigTool second", lines(1))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub XMLLoggerReadsItsEntriesBack()
        Dim strFile = TempFile(".xml")
        Dim oLogger As New clsXMLLogger(strFile)
        oLogger.Log(NewLog(enLogType.ERROR, "first"))
        oLogger.Log(NewLog(enLogType.DEBUG, "second"))
        ' A second logger on the same file reads the entries back, so they were written to the
        ' file rather than held in memory.
        Dim lstLogs = New clsXMLLogger(strFile).getLogs()
        Assert.Equal(2, lstLogs.Count)
        Assert.Equal("first", lstLogs(0).Message)
        Assert.Equal("details of first", lstLogs(0).Details)
        Assert.Equal(enLogType.DEBUG, lstLogs(1).LogType)
        Assert.Equal(enLogStatus.FAILURE, lstLogs(1).Status)
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub XMLLoggerGivesAnEmptyListForAnUnreadableFile()
        Dim strFile = TempFile(".xml")
        File.WriteAllText(strFile, "not xml")
        ' A file that is not XML gives an empty list instead of an exception.
        Assert.Empty(New clsXMLLogger(strFile).getLogs())
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub StreamAndConsoleLoggersWriteTheEntryText()
        Dim oWriter As New StringWriter
        Dim oLogger As New clsStreamLogger(oWriter)
        oLogger.Log(NewLog(enLogType.INFORMATION, "to stream"))
        ' The stream logger's text is checked only after writeLog.
        oLogger.writeLog()
        Assert.Contains("FAILURE INFORMATION ConfigTool to stream", oWriter.ToString())

        Dim oldOut = Console.Out
        Dim oConsole As New StringWriter
        ' Console output is captured in a StringWriter and restored in Finally, so later tests
        ' write to the real console even if Log throws.
        Console.SetOut(oConsole)
        Try
            ' VB needs Call to invoke a method directly on a New expression.
            Call New clsConsoleLogger().Log(NewLog(enLogType.ERROR, "to console"))
        Finally
            Console.SetOut(oldOut)
        End Try
        Assert.Contains("ERROR ConfigTool to console", oConsole.ToString())
    End Sub

    <Fact>
    Public Sub FormatterFillsEachPlaceholder()
        Dim oLog = NewLog(enLogType.WARNING, "msg")
        oLog.Application = "App"
        oLog.LogTime = New DateTime(2024, 3, 5, 14, 30, 0)
        ' Each placeholder is replaced by its field. {time} is written as year, month and day
        ' joined by hyphens, then hours, minutes and seconds joined by colons, with two-digit
        ' fields and a four-digit year.
        oLog.Formatter = New clsFormatter With {.FormatString = "{time}|{status}|{type}|{app}|{message}|{details}"}
        Assert.Equal("2024-03-05 14:30:00|FAILURE|WARNING|App|msg|details of msg", oLog.ToString())
    End Sub

    <Fact>
    Public Sub ChainLoggerPassesEntriesOnlyToChildrenWhoseStrictLevelAcceptsThem()
        Dim oStrict As New StringWriter, oLoose As New StringWriter
        ' The chain's own level is DEBUG, so both entries reach its children. The strict ERROR
        ' child keeps only the error entry, while the non-strict ERROR child also writes the info
        ' entry, so a level without strict does not filter.
        Dim oChain As New clsChainLogger(enLogType.DEBUG, True,
                                         New clsStreamLogger(oStrict, enLogType.ERROR, True),
                                         New clsStreamLogger(oLoose, enLogType.ERROR, False))
        oChain.Log(NewLog(enLogType.ERROR, "error entry"))
        oChain.Log(NewLog(enLogType.INFORMATION, "info entry"))
        Assert.Contains("error entry", oStrict.ToString())
        Assert.DoesNotContain("info entry", oStrict.ToString())
        Assert.Contains("info entry", oLoose.ToString())
    End Sub

    <Fact>
    Public Sub StrictLoggerDropsTypesBelowItsLevel()
        Dim oWriter As New StringWriter
        Dim oLogger As New clsStreamLogger(oWriter, enLogType.WARNING, True)
        Assert.True(oLogger.IsLoggable(enLogType.ERROR))
        Assert.True(oLogger.IsLoggable(enLogType.WARNING))
        Assert.False(oLogger.IsLoggable(enLogType.INFORMATION))
        oLogger.Log(NewLog(enLogType.DEBUG, "debug entry"))
        Assert.Equal("", oWriter.ToString())
    End Sub

    <Fact>
    Public Sub CompositeLoggerSendsToAllChildrenAndSwallowsAChildFailure()
        Dim oDB As New ListDB
        Dim oClosed As New StringWriter
        ' Disposing the logger first makes its write fail, which is the child failure under test.
        Dim oBroken As New clsStreamLogger(oClosed)
        oBroken.Dispose()
        Dim oWriter As New StringWriter
        Dim oComposite As New clsCompositeLogger(New List(Of clsAbstractLogger) From {
            oBroken, New clsStreamLogger(oWriter, enLogType.ERROR, True), New clsDBLogger(oDB)})
        oComposite.Log(NewLog(enLogType.DEBUG, "to all"))
        Assert.Contains("to all", oWriter.ToString())
        Assert.Single(oDB.Items)
        ' clsDBLogger inserts the entry object itself, which can be read as ILog.
        Assert.Equal("to all", CType(oDB.Items(0), ILog).Message)
    End Sub

    <Fact>
    Public Sub SafeLoggerHidesTheFailureOfItsLogger()
        Dim oBroken As New clsStreamLogger(New StringWriter)
        oBroken.Dispose()
        Dim oSafe As New clsSafeLogger(oBroken)
        oSafe.Log(NewLog(enLogType.ERROR, "lost"))
        ' The failed write is swallowed and nothing is recorded.
        Assert.Empty(oSafe.getLogs())
    End Sub

    <Fact>
    Public Sub EventLoggerWritesAndReadsBackItsOwnEntries()
        ' Mono keeps the event log in files under this folder (on Windows: the Windows event log).
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Path.GetTempPath(), "garrovik_eventlog_" & Guid.NewGuid().ToString("N")))
        Dim oLogger As New clsEventLogger("GarroVikTest")
        oLogger.Log(NewLog(enLogType.WARNING, "event entry"))
        Dim oLog = oLogger.getLogs().Single()
        Assert.Equal(enLogType.WARNING, oLog.LogType)
        Assert.Equal("GarroVikTest", oLog.Application)
        ' StartsWith is used because the read-back message can carry more text after the logged
        ' one.
        Assert.StartsWith("event entry", oLog.Message)
        oLogger.Dispose()
    End Sub

    <Fact>
    Public Sub MasterLoggerWritesErrorlogXmlBesideTheProgram()
        Dim strFile = clsSysInfo.getStartupPath(True) & "errorlog.xml"
        ' The GUID makes the message unique, since errorlog.xml stays beside the program across
        ' tests and runs.
        Dim strMessage = "master " & Guid.NewGuid().ToString("N")
        clsMasterLogger.getInstance().logLog(NewLog(enLogType.ERROR, strMessage))
        Dim oLogfile = clsXmlLogFileSerializer.readFile(strFile)
        Assert.Contains(oLogfile.Logs, Function(l) l.Message = strMessage)
    End Sub

    <Fact>
    Public Sub HandledExceptionReportLogsWithoutDialogBelowTheDisplayLevel()
        Dim strFile = clsSysInfo.getStartupPath(True) & "errorlog.xml"
        Dim strMessage = "handled " & Guid.NewGuid().ToString("N")
        ' DEBUG is below the level at which a dialog is shown, so the call only logs, and the
        ' exception's type name lands in the details.
        clsHandledExceptionReport.logLog(Of clsGeneralLog)(New InvalidOperationException(strMessage), enLogType.DEBUG, enLogStatus.OTHER)
        Dim oLog = clsXmlLogFileSerializer.readFile(strFile).Logs.Single(Function(l) l.Message = strMessage)
        Assert.Equal(enLogType.DEBUG, oLog.LogType)
        Assert.Contains("System.InvalidOperationException", oLog.Details)
    End Sub

    <Fact>
    Public Sub FastDebugLoggerWritesOnlyWhenEnabled()
        Dim strFile = clsSysInfo.getStartupPath(True) & "fast_errorlog.log"
        Dim strOff = "off " & Guid.NewGuid().ToString("N"), strOn = "on " & Guid.NewGuid().ToString("N")
        ' Written while logging is still disabled, so it must not appear in the file.
        clsFastDebugLogger.doFastLoggingDebugMode(strOff, "")
        clsFastDebugLogger.EnableLogging = True
        clsFastDebugLogger.doFastLoggingDebugMode(strOn, "", "CT", enLogType.DEBUG, enLogStatus.SUCCESS)
        ' Reset so that other tests start with logging disabled.
        clsFastDebugLogger.EnableLogging = False
        Dim strText = File.ReadAllText(strFile)
        Assert.Contains(strOn, strText)
        Assert.DoesNotContain(strOff, strText)
    End Sub

    <Fact>
    Public Sub MailLoggerSendsTheEntryToTheSmtpServer()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint.
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim intPort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        Dim strReceived As String = ""
        ' The server task is already accepting before the logger sends, and it stores the whole
        ' dialogue it received.
        Dim oServer = Threading.Tasks.Task.Run(Sub() strReceived = ServeOneMail(oListener))
        Dim oLogger As New clsMailLogger("127.0.0.1", "app@example.com", "admin@example.com")
        oLogger.Port = intPort
        oLogger.UseStandardMailMode = True
        oLogger.Log(NewLog(enLogType.ERROR, "mailed entry"))
        ' The server finishes only after QUIT or a closed connection, so waiting up to 10 s for it
        ' ensures the full mail arrived before the checks.
        Assert.True(oServer.Wait(10000))
        oListener.Stop()
        Assert.Contains("RCPT TO:<admin@example.com>", strReceived)
        Assert.Contains("Log Notification - ConfigTool", strReceived)
        Assert.Contains("mailed entry", strReceived)
    End Sub

    ''' <summary>A minimal SMTP server for one mail; returns the dialogue it received.</summary>
    Private Shared Function ServeOneMail(oListener As TcpListener) As String
        Dim sb As New Text.StringBuilder
        ' Replies use CRLF line endings as SMTP expects, and AutoFlush sends each reply to the
        ' client at once. Using disposes the writer, reader, stream and client in reverse order.
        Using oClient = oListener.AcceptTcpClient(), oStream = oClient.GetStream(),
              oReader As New StreamReader(oStream), oWriter As New StreamWriter(oStream) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' The greeting must come first, because the client waits for it before sending.
            oWriter.WriteLine("220 localhost")
            Dim bData As Boolean = False
            Do
                Dim strLine = oReader.ReadLine()
                ' Nothing means the client closed the connection.
                If strLine Is Nothing Then Exit Do
                sb.AppendLine(strLine)
                If bData Then
                    ' Inside DATA, lines are only recorded until a lone dot ends the message,
                    ' which is answered with 250.
                    If strLine = "." Then bData = False : oWriter.WriteLine("250 OK")
                ElseIf strLine.StartsWith("DATA") Then
                    bData = True : oWriter.WriteLine("354 go on")
                ElseIf strLine.StartsWith("QUIT") Then
                    oWriter.WriteLine("221 bye") : Exit Do
                Else
                    ' Any other command, such as the sender and recipient lines, is accepted with
                    ' 250.
                    oWriter.WriteLine("250 OK")
                End If
            Loop
        End Using
        Return sb.ToString()
    End Function

End Class
