Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices

Public Class WindowsNotification
    Implements IDisposable

    ''' <summary>
    ''' These are the default task names used when the caller gives none; the delete method removes
    ''' both when it is called without a name.
    ''' </summary>
    Private ReadOnly sReminderNameMsg As String = "[CT]ReminderMsg"
    Private ReadOnly sReminderNameAC As String = "[CT]ReminderAC"

    Private ReadOnly sSchtasksApp As String = "schtasks.exe"
    ''' <summary>
    ''' The task name goes in {0} and the message in {1}; the message sits in single quotes inside
    ''' the double-quoted /tr command, which is why double quotes are stripped from both beforehand.
    ''' </summary>
    Private ReadOnly sSchtasksBase As String = "/create /tn ""{0}"" /f /tr ""msg * '{1}'"""
    ''' <summary>
    ''' Each variant is built by appending to the previous one, so the placeholder numbers stay
    ''' aligned: {2} is the start time, then {3} is the start date in the date-bound variants.
    ''' </summary>
    Private ReadOnly sSchtasksBaseTime As String = sSchtasksBase & " /st {2}" ' Time (HH:mm)
    Private ReadOnly sSchtasksTodayOnce As String = sSchtasksBaseTime & " /sc once" ' every day once
    Private ReadOnly sSchtasksDateOnce As String = sSchtasksTodayOnce & " /sd {3}" ' Once only on given date yyyy/MM/dd
    ''' <summary>
    ''' Here {4} takes a whole schedule clause appended after the start date.
    ''' </summary>
    Private ReadOnly sSchtasksRepeatently As String = sSchtasksBaseTime & " /sd {3} {4}" ' Given date and repeats weekly (MON, TUE, WED, THU, FRI, SAT)

    ''' <summary>
    ''' {0} is the full path of the notifier program the task runs, {1} the task name and {2} its
    ''' quoted argument, so the time and date placeholders sit one number higher than in the
    ''' msg-based strings.
    ''' </summary>
    Private ReadOnly sWindowsActionCenterBase As String = "/create /tn ""{1}"" /f /tr ""{0} '{2}'"" "
    Private ReadOnly sWindowsActionCenterBaseTime As String = sWindowsActionCenterBase & " /st {3}" ' Time (HH:mm)
    Private ReadOnly sWindowsActionCenterTodayOnce As String = sWindowsActionCenterBaseTime & " /sc once" ' every day once
    Private ReadOnly sWindowsActionCenterDateOnce As String = sWindowsActionCenterTodayOnce & " /sd {4}" ' Once only on given date yyyy/MM/dd
    Private ReadOnly sWindowsActionCenterRepeatently As String = sWindowsActionCenterBaseTime & " /sd {4} {5}" ' Given date and repeats weekly (MON, TUE, WED, THU, FRI, SAT)

    Private ReadOnly sSchtasksPSTest As String = "/create /tn ""{0}"" /f /tr ""powershell -file ""C:\temp\test.ps1"""" /sc once /st {2}"

    ''' <summary>
    ''' Maps day numbers 1 to 7, Monday first, to the day abbreviations schtasks accepts.
    ''' </summary>
    Private ReadOnly weekDay As New Dictionary(Of Integer, String) From {
        {1, "MON"},
        {2, "TUE"},
        {3, "WED"},
        {4, "THU"},
        {5, "FRI"},
        {6, "SAT"},
        {7, "SUN"}
        }

    Private Property PermanentNotification As New List(Of NotifyIcon)

    Private disposedValue As Boolean


    ''' <summary>
    ''' Shared by every instance and call, so the hidden message-loop form is created once per
    ''' process and reused afterwards.
    ''' </summary>
    Private Shared _form As Form

    ''' <summary>
    ''' Every double quote is removed rather than escaped, because a quote inside the message or
    ''' name would close the surrounding quoted schtasks argument early. Nothing is passed through
    ''' unchanged.
    ''' </summary>
    Private Shared Function RemoveQuotes(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("""", "")
    End Function

#Region "Schtasks"
    ''' <summary>
    ''' Runs a schtasks query for the default message task and reads its full console output. The
    ''' task counts as present only if that output carries a next-run label in English or German, so
    ''' other display languages report False.
    ''' </summary>
    Private Function checkSchtasksReminderExistsDraft() As Boolean
        ' Use Windows "Taskschedular"
        Dim process As New Process With {
            .StartInfo = New ProcessStartInfo With {
                .FileName = "schtasks.exe",
                .Arguments = $"/query /tn ""{sReminderNameMsg}""",
                .RedirectStandardOutput = True,
                .UseShellExecute = False,
                .CreateNoWindow = True
                }
            }

        process.Start()
        ' Reading stdout to the end before WaitForExit keeps the child from blocking on a full
        ' output pipe.
        Dim output As String = process.StandardOutput.ReadToEnd()
        process.WaitForExit()

        If output.Contains("Next Run") OrElse output.Contains("Nächste Ausführung") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True as soon as the delete command is launched; it neither waits for nor checks the
    ''' result of the deletion.
    ''' </summary>
    Private Function deleteSchtasksReminderExistsDraft() As Boolean
        ' Use Windows "Taskschedular"
        If checkSchtasksReminderExistsDraft() Then
            Try
                Process.Start(sSchtasksApp, $"/delete /f /tn ""{sReminderNameMsg}""")
            Catch ex As Exception
                Return False
            End Try

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An empty or Nothing name (Nothing compares equal to "" in VB) deletes both default tasks,
    ''' while a given name deletes only that task. Launch failures are swallowed, and the method
    ''' returns without waiting for schtasks.
    ''' </summary>
    Public Sub deleteSchtasksReminderExists(Optional name As String = "")
        Dim sName As String = RemoveQuotes(name)
        If name = "" Then sName = sReminderNameMsg
        Try
            Process.Start(sSchtasksApp, $"/delete /f /tn ""{sName}""")
        Catch ex As Exception
        End Try

        If name = "" Then
            sName = sReminderNameAC
            Try
                Process.Start(sSchtasksApp, $"/delete /f /tn ""{sName}""")
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Expects "[name]:message@date", where the bracketed prefix is optional. Example:
    ''' "[Lunch]:Eat@&lt;date text&gt;" yields task name "[Lunch]" (only the colon is trimmed, the
    ''' brackets stay), message "Eat" and date text "&lt;date text&gt;". Without the prefix, the
    ''' default task name is used.
    ''' </summary>
    Public Function executeSchtasksReminder(sIdentifierString As String) As Boolean
        ' The character class also contains ']' and ':', so the greedy match runs to the last "]:"
        ' in the string; "[a]:b]:c@x" gives the name "[a]:b]".
        Dim pattern As String = "^\[[\w\d\s!@#$%^&*()_+{}\[\]:;\""'<>,./|\\-]+\]:"
        Dim reminderName As String = ""
        Dim sURLReminder As String = sIdentifierString

        Dim sMatch As Match = Regex.Match(sURLReminder, pattern)
        If sMatch.Success Then
            reminderName = sMatch.Value
            reminderName = reminderName.Trim(":")

            sURLReminder = sURLReminder.Substring(sMatch.Index + sMatch.Length)
        End If

        ' The split limit of 2 cuts at the first '@' only, so the message cannot contain '@' while
        ' the date text may; input with no '@' returns False.
        Dim parts As String() = sURLReminder.Split(New Char() {"@"c}, 2)
        If parts.Length < 2 Then Return False
        Return executeSchtasksReminder(parts(0), parts(1), reminderName)
    End Function

    Public Function executeSchtasksReminder(message As String, dateTimeString As String, reminderName As String) As Boolean
        ' Item1 flags a successful parse, Item2's date selects the schedule variant, Item3 fills
        ' the start-date slot and Item4 fills the start-time slot.
        Dim result = DateTimeParser.ParseCustomDateTime(dateTimeString)

        ' Check if date is valid
        If reminderName = "" Then reminderName = sReminderNameMsg
        reminderName = RemoveQuotes(reminderName)
        message = RemoveQuotes(message)

        If result.Item1 = True Then
            Try
                Dim process As New Process()
                process.StartInfo.FileName = sSchtasksApp
                process.StartInfo.RedirectStandardOutput = True
                process.StartInfo.UseShellExecute = False
                process.StartInfo.CreateNoWindow = True

                ' A date equal to today uses the variant without /sd; any other date, past or
                ' future, adds the start date from Item3.
                Select Case result.Item2.Date
                    ' every day once
                    Case Date.Today
                        process.StartInfo.Arguments = String.Format(sSchtasksTodayOnce, reminderName, message, result.Item4)
                    ' Once only on given date yyyy/MM/dd
                    Case Else
                        process.StartInfo.Arguments = String.Format(sSchtasksDateOnce, reminderName, message, result.Item4, result.Item3)
                End Select

                process.Start()
                Dim output As String = process.StandardOutput.ReadToEnd()
                ' ReadToEnd has already waited for stdout to close, so this one-second wait mainly
                ' lets HasExited and ExitCode settle before the fallback check.
                process.WaitForExit(1000) ' Warten Sie auf das Ende des Prozesses

                ' Success is recognised from English output text first; on other display
                ' languages, an exit code of 0 is the deciding check.
                If output.Contains("Next Run") Then
                    Return True
                ElseIf output.Contains("successfully") Then
                    Return True
                End If
                Return process.HasExited AndAlso process.ExitCode = 0
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function
#End Region

#Region "Windows Action Center Notification"
    ''' <summary>
    ''' Uses the same "[name]:message@date" parsing as the schtasks overload, with the same greedy
    ''' prefix match and split at the first '@', then hands the parts and timeout to the
    ''' notifier-based scheduler.
    ''' </summary>
    Public Function executeWindowsActionCenterNotification(pathNotifier As String, iTimeout As Integer, sIdentifierString As String) As Boolean
        Dim pattern As String = "^\[[\w\d\s!@#$%^&*()_+{}\[\]:;\""'<>,./|\\-]+\]:"
        Dim reminderName As String = ""
        Dim sURLReminder As String = sIdentifierString

        Dim sMatch As Match = Regex.Match(sURLReminder, pattern)
        If sMatch.Success Then
            reminderName = sMatch.Value
            reminderName = reminderName.Trim(":")

            sURLReminder = sURLReminder.Substring(sMatch.Index + sMatch.Length)
        End If

        Dim parts As String() = sURLReminder.Split(New Char() {"@"c}, 2)
        If parts.Length < 2 Then Return False
        Return executeWindowsActionCenterNotification(pathNotifier, parts(0), parts(1), reminderName, iTimeout)
    End Function

    Public Function executeWindowsActionCenterNotification(pathNotifier As String, message As String, dateTimeString As String, reminderName As String, iTimeout As Integer) As Boolean
        Dim result = DateTimeParser.ParseCustomDateTime(dateTimeString)
        Dim pathFull As String = pathNotifier

        ' A path that does not resolve from the current directory is taken as relative to the
        ' executing assembly's folder. The combined path is not checked again, so a missing
        ' notifier only shows up when the task runs.
        If File.Exists(pathNotifier) = False Then
            pathFull = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), pathNotifier)
        Else
            pathFull = Path.GetFullPath(pathNotifier)
        End If

        ' Check if date is valid
        If reminderName = "" Then reminderName = sReminderNameAC
        reminderName = RemoveQuotes(reminderName)
        message = RemoveQuotes(message)

        If result.Item1 = True Then
            Try
                Dim process As New Process()
                process.StartInfo.FileName = sSchtasksApp
                process.StartInfo.RedirectStandardOutput = True
                process.StartInfo.UseShellExecute = False
                process.StartInfo.CreateNoWindow = True

                ' Same choice as the msg variant: today schedules without a start date, any other
                ' date adds Item3 as /sd, and Item4 is the start time in both cases.
                Select Case result.Item2.Date
                    ' every day once
                    Case Date.Today
                        process.StartInfo.Arguments = String.Format(sWindowsActionCenterTodayOnce, $"{pathFull}", $"{reminderName}", $"{message}", result.Item4)
                    ' Once only on given date yyyy/MM/dd
                    Case Else
                        process.StartInfo.Arguments = String.Format(sWindowsActionCenterDateOnce, $"{pathFull}", $"{reminderName}", $"{message}", result.Item4, result.Item3)
                End Select

                process.Start()
                Dim output As String = process.StandardOutput.ReadToEnd()
                process.WaitForExit(1000) ' Warten Sie auf das Ende des Prozesses

                ' Unlike the msg overload, the exit code and both output texts are tested
                ' together, so any one of them is enough for success.
                If (process.HasExited AndAlso process.ExitCode = 0) OrElse output.Contains("Next Run") OrElse output.Contains("successfully") Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

#End Region

#Region "WindowsNotification (Tray)"
    ''' <summary>
    ''' Shows a tray balloon and returns a success flag together with the NotifyIcon. A supplied
    ''' context takes precedence over owner; with neither, a shared hidden form is used. With a
    ''' context, Post returns before the icon exists, so the tuple can carry Nothing and True.
    ''' </summary>
    Public Shared Function exectuteWindowsNotification(
        message As String,
        Optional iTimeout As Integer = 5000,
        Optional title As String = "",
        Optional icon As Drawing.Icon = Nothing,
        Optional owner As Form = Nothing,
        Optional context As SynchronizationContext = Nothing
        ) As (Boolean, System.Windows.Forms.NotifyIcon)
        ' Tray-Icon erstellen
        Dim trayIcon As System.Windows.Forms.NotifyIcon = Nothing
        Dim bUseForm As Boolean = False
        Dim bSuccess As Boolean = True
        Dim frm As Form = owner

        Dim sTitle As String = title
        Dim sText As String = message

        ' If neither owner nor context, use hidden form (invisible) or context
        If owner Is Nothing AndAlso context Is Nothing Then
            ' The form is created on a background STA thread that runs Application.Run, which
            ' gives Invoke a live message loop; making the form visible forces its window handle,
            ' which Invoke requires.
            If _form Is Nothing Then
                ' The hidden form gets its own thread with a message loop, so Invoke from any
                ' thread reaches it.
                Using ready As New ManualResetEvent(False)
                    Dim uiThread As New Thread(Sub()
                                                   _form = New Form With {
                                                       .Size = New System.Drawing.Size(0, 0),
                                                       .FormBorderStyle = FormBorderStyle.None,
                                                       .WindowState = FormWindowState.Minimized,
                                                       .Location = New System.Drawing.Point(-1000, -1000),
                                                       .Visible = True
                                                       }
                                                   ready.Set()
                                                   Application.Run()
                                               End Sub) With {.IsBackground = True}
                    uiThread.SetApartmentState(ApartmentState.STA)
                    uiThread.Start()
                    ' Blocks until the new thread has assigned _form, so frm below is never read
                    ' before the form exists.
                    ready.WaitOne()
                End Using
            End If

            frm = _form
        End If

        ' A default icon is supplied because a NotifyIcon without an icon is not shown in the
        ' tray.
        If icon Is Nothing Then icon = System.Drawing.SystemIcons.Information
        Try
            If bUseForm = False Then
                ' Built as a lambda so the NotifyIcon is created on the thread that owns the form
                ' or context, where its window messages are processed.
                Dim trayIconPostLogic As Action =
                    Sub()
                        Try
                            trayIcon = New System.Windows.Forms.NotifyIcon With {
                                .Visible = True,
                                .Icon = icon,
                                .BalloonTipTitle = sTitle,
                                .BalloonTipText = sText
                                }

                            trayIcon.ShowBalloonTip(iTimeout)
                            ' A positive timeout disposes the icon after that many milliseconds on
                            ' a pool thread; zero or less leaves it in the tray until the caller
                            ' disposes the returned icon.
                            If iTimeout > 0 Then
                                Task.Run(Sub()
                                             ' Warten Sie, um die Nachricht sichtbar zu lassen
                                             Task.Delay(iTimeout).Wait()
                                             trayIcon.Dispose()
                                         End Sub)
                            End If
                        Catch ex As Exception
                            ' bSuccess is a captured variable, so a failure inside the marshalled
                            ' call still reaches the returned flag when the call ran
                            ' synchronously.
                            bSuccess = False
                        End Try
                    End Sub

                If context IsNot Nothing Then
                    context.Post(Sub() trayIconPostLogic(), Nothing)
                Else
                    ' Invoke blocks until the lambda has run on the form's thread, so trayIcon and
                    ' bSuccess are final when the method returns.
                    frm?.Invoke(trayIconPostLogic)
                End If
            Else
                Dim BNH As New BalloonNotificationHelper(frm, sText, iTimeout, sTitle, icon)
                trayIcon = BNH.BalloonNotification

                Task.Run(Sub()
                             ' Warten Sie, um die Nachricht sichtbar zu lassen
                             Task.Delay(iTimeout).Wait()
                         End Sub)
            End If
        Catch ex As Exception
            bSuccess = False
        End Try

        Return (bSuccess, trayIcon)
    End Function

    ''' <summary>
    ''' Creates its NotifyIcon on the constructing thread, then uses the owner's Invoke to show the
    ''' balloon and schedule disposal after iTimeout. With owner Nothing, the balloon is never shown
    ''' and the icon stays visible until Dispose is called.
    ''' </summary>
    Friend Class BalloonNotificationHelper
        Implements IDisposable

        Private disposedValue As Boolean
        Public Sub New(owner As Form, message As String, Optional iTimeout As Integer = 5000, Optional title As String = "", Optional icon As Drawing.Icon = Nothing)
            BalloonNotification = Nothing
            BalloonNotification = New NotifyIcon() With {
                    .Visible = True,
                    .Icon = icon,
                    .BalloonTipTitle = title,
                    .BalloonTipText = message
                    }

            owner?.Invoke(
                Sub()
                    Try
                        ' Zeigt die Benachrichtigung an
                        BalloonNotification.ShowBalloonTip(iTimeout)

                        ' Wartet für die Anzeigedauer und entfernt das Icon danach
                        Task.Run(Sub()
                                     ' Warten Sie, um die Nachricht sichtbar zu lassen
                                     Task.Delay(iTimeout).Wait()
                                     BalloonNotification.Dispose()
                                 End Sub)
                    Catch ex As Exception
                    End Try
                End Sub)
        End Sub

        Public Property BalloonNotification As NotifyIcon

        ''' <summary>
        ''' Disposes BalloonNotification whether or not it is called from Dispose; the flag stops
        ''' repeated calls from doing this again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposedValue = False Then
                If disposing Then
                    BalloonNotification?.Dispose()
                End If

                BalloonNotification?.Dispose()
                disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(disposing As Boolean)" ein.
            Dispose(disposing:=True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
#End Region


    ''' <summary>
    ''' Only records the disposed state; nothing else is released here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            Me.disposedValue = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the standard dispose pattern: forwards with disposing set to True and suppresses
    ''' finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(disposing As Boolean)" ein.
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
