/*
 * Schedules reminders through the Windows Task Scheduler command-line tool and shows tray balloon
 * notifications. A reminder string of the form "[name]:message@when" is split into an optional
 * task name, the message and a date/time expression. DateTimeParser turns the expression into a
 * date plus formatted date and time strings, which fill composite format strings built in the
 * constructor and passed to schtasks.exe /create. One path schedules a task that runs msg with the
 * message; the other schedules a task that runs a notifier executable given by path. Balloon
 * notifications are static and need an owner form, a synchronization context, or a shared hidden
 * form hosted on its own message-loop thread.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Drawing;
using GarroVik.Tools2.DateTimeParser;

namespace GarroVik.Tools2.WindowsNotification
{
    public class WindowsNotification : IDisposable
    {
        #region Properties and Constructor

        /// <summary>
        /// Format slots are {0} for the task name and {1} for the message, and /f replaces any task
        /// of the same name. The message sits in single quotes inside the double-quoted /tr value,
        /// which is why sanitizeArgument turns double quotes into single ones.
        /// </summary>
        private string sSchtasksBase = @"/create /tn ""{0}"" /f /tr ""msg * '{1}'""";
        private string sSchtasksBaseTime;
        private string sSchtasksTodayOnce;
        private string sSchtasksDateOnce;
        private string sSchtasksRepeatently;
        /// <summary>
        /// Same layout, but {0} is the notifier executable, {1} the task name and {2} the message,
        /// so every later slot is one higher than in the msg strings.
        /// </summary>
        private string sWindowsActionCenterBase = @"/create /tn ""{1}"" /f /tr ""{0} '{2}'""";
        private string sWindowsActionCenterBaseTime;
        private string sWindowsActionCenterTodayOnce;
        private string sWindowsActionCenterDateOnce;
        private string sWindowsActionCenterRepeatently;
        /// <summary>
        /// Default task names, used when a reminder string carries no [identifier] and removed by
        /// deleteSchtasksReminderExists when it is called without a name.
        /// </summary>
        private string sReminderNameMsg = "[CT]ReminderMsg";
        private string sReminderNameAC = "[CT]ReminderAC";
        private string sSchtasksApp = @"schtasks.exe";
        /// <summary>
        /// Keys 1 to 7 map to schtasks day abbreviations, starting with Monday.
        /// </summary>
        private Dictionary<int, string> weekDay = new Dictionary<int, string>()
        {   {1, "MON" }, { 2, "TUE" }, { 3, "WED" }, { 4, "THU" }, { 5, "FRI" }, { 6, "SAT" }, { 7, "SUN" }
        };
        private List<NotifyIcon> PermanentNotification { get; set; } = new List<NotifyIcon>();

        public WindowsNotification()
        {
            // The derived strings are built here because C# field initializers cannot read other
            // instance fields. Each one extends the previous, so sSchtasksDateOnce becomes base +
            // " /st {2} /sc once /sd {3}".
            this.sSchtasksBaseTime = this.sSchtasksBase + " /st {2}";
            this.sSchtasksTodayOnce = this.sSchtasksBaseTime + " /sc once";
            this.sSchtasksDateOnce = this.sSchtasksTodayOnce + " /sd {3}";
            // In this variant, {4} is appended verbatim after the start date.
            this.sSchtasksRepeatently = this.sSchtasksBaseTime + " /sd {3} {4}";

            this.sWindowsActionCenterBaseTime = this.sWindowsActionCenterBase + " /st {3}";
            this.sWindowsActionCenterTodayOnce = this.sWindowsActionCenterBaseTime + " /sc once";
            this.sWindowsActionCenterDateOnce = this.sWindowsActionCenterTodayOnce + " /sd {4}";
            this.sWindowsActionCenterRepeatently = this.sWindowsActionCenterBaseTime + " /sd {4} {5}";
        }
        #endregion


        #region [ Dispose Button - Begin ]
        private bool disposedValue;
        #region Upper Features
        /// <summary>
        /// The "this. Disposed" is used to detect redundant calls, and it is the actual method of implementing the release logic
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // The flag turns repeated calls into no-ops; the disposing branch has nothing to
            // release.
            if (!disposedValue)
            {
                if (disposing)
                {
                }

                disposedValue = true;
            }
        }
        public void Dispose()
        {
            // Ohne dies zu ändern, fügen Sie den obigen Code zum Bereinigen in die Dispose (bool disposing) -Methode ein.
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
        #endregion
        #endregion [ Dispose Button - End ]

        private static string sanitizeArgument(string value)
        {
            // A null value becomes an empty string, and double quotes become single quotes so a
            // value cannot end the double-quoted argument it is placed in. For example, say "hi"
            // becomes say 'hi'.
            return (value ?? "").Replace("\"", "'");
        }

        /// <summary>
        /// Queries the default msg task and reads all standard output before waiting, so a full
        /// output pipe cannot stall the child. The task counts as present only if the output
        /// contains the "Next Run" label in English or German; output in any other display language
        /// gives false.
        /// </summary>
        private bool checkSchtasksReminderExistsDraft()
        {
            Process process = new Process();
            process.StartInfo.FileName = @"schtasks.exe";
            process.StartInfo.Arguments = @"/query /tn """ + this.sReminderNameMsg + @"""";
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.CreateNoWindow = true;
            process.Start();
            string swReturn = process.StandardOutput.ReadToEnd();
            process.WaitForExit();

            if (swReturn.Contains("Next Run") || swReturn.Contains("Nächste Ausführung"))
                return true;

            return false;
        }

        private bool deleteSchtasksReminderExistsDraft()
        {
            // Deletion is attempted only when the query found the task. The method returns true
            // once the delete process has started, without waiting for it to finish.
            if (this.checkSchtasksReminderExistsDraft() == true)
            {
                try
                {
                    string sCmdString = @"/delete /f /tn """ + this.sReminderNameMsg + @"""";
                    Process process = Process.Start(this.sSchtasksApp, sCmdString);
                }
                catch (Exception ex)
                {
                    return false;
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// With no name, both default tasks (msg and notifier) are deleted; with a name, only that
        /// task is deleted. Each /delete process is started and not awaited, and errors starting it
        /// are ignored.
        /// </summary>
        private void deleteSchtasksReminderExists(string name = "")
        {
            string reminderName = name;
            if (string.IsNullOrEmpty(name))
            {
                reminderName = this.sReminderNameMsg;
            }

            try
            {
                string sCmdString = @"/delete /f /tn """ + sanitizeArgument(reminderName) + @"""";
                Process process = Process.Start(this.sSchtasksApp, sCmdString);
            }
            catch (Exception ex) { }

            if (string.IsNullOrEmpty(name))
            {
                reminderName = this.sReminderNameAC;
                try
                {
                    string sCmdString = @"/delete /f /tn """ + reminderName + @"""";
                    Process process = Process.Start(this.sSchtasksApp, sCmdString);
                }
                catch (Exception ex) { }
            }
        }

        public bool executeSchtasksReminder(string sIdentifierString)
        {
            // The pattern is anchored at the start, so an identifier is recognised only as a
            // prefix. The character class includes ']', ':' and '@', so the greedy match ends at
            // the last "]:" in the string. Trim(':') removes only the colon, which keeps the
            // brackets in the task name: "[Tea]:Brew@15:30" gives "[Tea]" and leaves "Brew@15:30".
            string identifierPattern = @"^\[[\w\d\s!@#$%^&*()_+{}\[\]:;\""'<>,./|\\-]+\]:";
            string identifier = "";
            string processedString = sIdentifierString;
            Match match = Regex.Match(processedString, identifierPattern);

            if (match.Success)
            {
                identifier = match.Value;
                identifier = identifier.Trim(':');
                processedString = processedString.Substring(match.Index + match.Length);
            }
            // A count of 2 splits at the first '@' only, so the date part may itself contain '@'.
            // Input without any '@' returns false and schedules nothing.
            string[] segments = processedString.Split(new char[] { '@' }, 2);
            if (segments.Length < 2)
            {
                return false;
            }

            return executeSchtasksReminder(segments[0], segments[1], identifier);
        }

        /// <summary>
        /// An unparsed date returns false before any process starts, and an empty name falls back
        /// to the default msg task name.
        /// </summary>
        public bool executeSchtasksReminder(string message, string dateTimeString, string reminderName)
        {
            (bool ok, DateTime date, string sReturnDate, string sReturnTime) triple = DateTimeParser.DateTimeParser.ParseCustomDateTime(dateTimeString);

            if (string.IsNullOrEmpty(reminderName))
            {
                reminderName = this.sReminderNameMsg;
            }


            if (triple.ok)
            {
                try
                {
                    Process process = new Process();
                    process.StartInfo.FileName = this.sSchtasksApp;
                    process.StartInfo.RedirectStandardOutput = true;
                    process.StartInfo.UseShellExecute = false;
                    process.StartInfo.CreateNoWindow = true;

                    // Only the calendar date is compared. A reminder for today omits /sd, so
                    // schtasks uses its default start date; any other day passes sReturnDate.
                    if (triple.date.Date.Equals(DateTime.Today.Date))
                    {
                        process.StartInfo.Arguments = string.Format(this.sSchtasksTodayOnce, sanitizeArgument(reminderName), sanitizeArgument(message), triple.sReturnTime);
                    }
                    else
                    {
                        process.StartInfo.Arguments = string.Format(this.sSchtasksDateOnce, sanitizeArgument(reminderName), sanitizeArgument(message), triple.sReturnTime, triple.sReturnDate);
                    }

                    process.Start();
                    string swReturn = process.StandardOutput.ReadToEnd();
                    // ReadToEnd returns only when the output stream closes, and the one-second
                    // wait is then a short grace period for the process to exit.
                    process.WaitForExit(1000);

                    // The output text is checked first. The exit code decides only when neither
                    // marker appears, and a process still running after the wait counts as
                    // failure.
                    if (swReturn != null && swReturn.Contains("Next Run"))
                    {
                        return true;
                    }
                    else if (swReturn != null && swReturn.Contains("successfully"))
                    {
                        return true;
                    }

                    return process.HasExited && process.ExitCode == 0;
                }
                catch (Exception ex)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Parses the reminder string exactly as the msg overload does, then forwards the pieces
        /// together with the notifier path and timeout.
        /// </summary>
        public bool executeWindowsActionCenterNotification(string pathNotifier, int iTimeout, string sIdentifierString)
        {
            string identifierPattern = @"^\[[\w\d\s!@#$%^&*()_+{}\[\]:;\""'<>,./|\\-]+\]:";
            string identifier = "";
            string processedString = sIdentifierString;
            Match match = Regex.Match(processedString, identifierPattern);

            if (match.Success)
            {
                identifier = match.Value;
                identifier = identifier.Trim(':');
                processedString = processedString.Substring(match.Index + match.Length);
            }

            string[] segments = processedString.Split(new char[] { '@' }, 2);
            if (segments.Length < 2)
            {
                return false;
            }
            return executeWindowsActionCenterNotification(pathNotifier, segments[0], segments[1], identifier, iTimeout);
        }

        public bool executeWindowsActionCenterNotification(string pathNotifier, string message, string dateTimeString, string reminderName, int iTimeout)
        {
            (bool ok, DateTime date, string sReturnDate, string sReturnTime) triple = DateTimeParser.DateTimeParser.ParseCustomDateTime(dateTimeString);

            string app = pathNotifier;
            // An existing path is made absolute. Any other path is combined with the directory of
            // the executing assembly, and the result is not checked for existence.
            if (!System.IO.File.Exists(pathNotifier))
            {
                app = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), pathNotifier);
            }
            else
            {
                app = Path.GetFullPath(pathNotifier);
            }


            // An unparsed date still goes through path resolution, but returns false below.
            if (string.IsNullOrEmpty(reminderName))
            {
                reminderName = this.sReminderNameAC;
            }

            if (triple.ok)
            {
                try
                {
                    Process process = new Process();
                    process.StartInfo.FileName = this.sSchtasksApp;
                    process.StartInfo.RedirectStandardOutput = true;
                    process.StartInfo.UseShellExecute = false;
                    process.StartInfo.CreateNoWindow = true;

                    if (triple.date.Date.Equals(DateTime.Today.Date))
                    {
                        // The resolved notifier path becomes the /tr command and the quoted
                        // message becomes its argument; today's reminders again omit /sd.
                        process.StartInfo.Arguments = string.Format(this.sWindowsActionCenterTodayOnce, sanitizeArgument(app), sanitizeArgument(reminderName), sanitizeArgument(message), triple.sReturnTime);
                    }
                    else
                    {
                        process.StartInfo.Arguments = string.Format(this.sWindowsActionCenterDateOnce, sanitizeArgument(app), sanitizeArgument(reminderName), sanitizeArgument(message), triple.sReturnTime, triple.sReturnDate);
                    }

                    process.Start();
                    string swReturn = process.StandardOutput.ReadToEnd();
                    process.WaitForExit(1000);

                    // Unlike the msg path, exit code 0 and the output markers are alternatives:
                    // either one is enough for success.
                    if ((process.HasExited && process.ExitCode == 0) || (swReturn != null && (swReturn.Contains("Next Run") || swReturn.Contains("successfully"))))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }

                }
                catch (Exception ex)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a success flag and the NotifyIcon created for the balloon. An explicit owner
        /// form is used if given; otherwise the context, if given; otherwise the shared hidden
        /// form.
        /// </summary>
        public static (bool success, NotifyIcon balloonNotification) exectuteWindowsNotification(string message, int iTimeout = 5000, string title = "",
        Icon icon = null, Form owner = null, SynchronizationContext context = null
            )
        {
            bool success = true;

            bool isUIThread = false;

            NotifyIcon balloonNotification = null;
            Form _ownerOwner = owner;
            string balloonTitle = string.IsNullOrEmpty(title) ? "" : title;
            string balloonMessage = message;

            if (_ownerOwner == null && context == null)
            {
                // The first call with neither an owner nor a context starts a background STA
                // thread that creates the hidden form and then runs a message loop. The
                // ManualResetEvent blocks the caller until _form is assigned, so it is never read
                // before it exists. Because the thread is a background thread, it does not keep
                // the process alive.
                if (_form == null)
                {
                    using (ManualResetEvent ready = new ManualResetEvent(false))
                    {
                        Thread uiThread = new Thread(() =>
                        {
                            // Making the form visible creates its window handle on this thread,
                            // which Control.Invoke needs; the size and off-screen location keep it
                            // out of view.
                            _form = new Form
                            {
                                Size = new Size(0, 0),
                                FormBorderStyle = FormBorderStyle.None,
                                WindowState = FormWindowState.Minimized,
                                Location = new Point(-1000, -1000), // Platziere das Formular außerhalb des sichtbaren Bereichs
                                Visible = true // Das Formular bleibt nicht sichtbar, wird jedoch für Invoke verwendet
                            };
                            // Set is called before Application.Run because Run blocks for the life
                            // of the thread.
                            ready.Set();
                            Application.Run();
                        });
                        uiThread.IsBackground = true;
                        uiThread.SetApartmentState(ApartmentState.STA);
                        uiThread.Start();
                        ready.WaitOne();
                    }
                }
                _ownerOwner = _form;
            }

            if (icon == null)
            {
                icon = SystemIcons.Information;
            }

            try
            {
                if (!isUIThread)
                {
                    // The NotifyIcon is created inside the action so that it belongs to the thread
                    // that runs the action, whether that is the form's thread or the context's.
                    Action showBalloonNotificationAction = delegate ()
                    {
                        try
                        {
                            // 创建 NotifyIcon 实例
                            balloonNotification = new NotifyIcon()
                            {
                                Visible = true,
                                Icon = icon,
                                BalloonTipTitle = balloonTitle,
                                BalloonTipText = balloonMessage
                            };

                            // 显示气泡通知
                            balloonNotification.ShowBalloonTip(iTimeout);

                            // 设置提示超时，自动清除资源
                            if (iTimeout > 0)
                            {
                                // When the timeout is positive, a thread-pool task waits the
                                // timeout and then disposes the icon, removing it from the tray.
                                // With zero or a negative timeout, the icon stays until the caller
                                // disposes the returned instance.
                                Task.Run(() =>
                                {
                                    Task.Delay(iTimeout).Wait();
                                    balloonNotification.Dispose();
                                });
                            }
                        }
                        catch (Exception ex)
                        {
                            success = false;
                        }
                    };

                    // Post is asynchronous, so with a context the returned icon can still be null
                    // and success still true when this method returns. Errors inside the action
                    // are then not reflected in the result.
                    if (context != null)
                    {
                        context.Post(state => showBalloonNotificationAction(), null);
                    }
                    else
                    {
                        // Invoke runs the action on the form's thread and waits for it, so the
                        // icon and success flag are set before the method returns.
                        _ownerOwner?.Invoke(showBalloonNotificationAction);
                    }
                }
                else
                {
                    // The helper builds the icon, then shows it through the owner and schedules
                    // its own disposal.
                    BalloonNotificationHelper helper = new BalloonNotificationHelper(_ownerOwner, balloonMessage, iTimeout, balloonTitle, icon);
                    balloonNotification = helper.BalloonNotification;
                    Task.Run(() =>
                    {
                        Task.Delay(iTimeout).Wait();
                    });
                }
            }
            catch (Exception ex)
            {
                success = false;
            }

            return (success, balloonNotification);
        }

        /// <summary>
        /// Creates the NotifyIcon on the constructing thread, then uses owner.Invoke to show the
        /// balloon on the owner's thread and dispose the icon after iTimeout. With a null owner,
        /// the icon is created and visible, but no balloon is shown and no timed disposal is
        /// scheduled.
        /// </summary>
        internal class BalloonNotificationHelper : IDisposable
        {
            #region Upper Features

            public NotifyIcon BalloonNotification { get; set; }

            public BalloonNotificationHelper(Form owner, string message, int iTimeout = 5000, string title = "", Icon icon = null)
            {
                // Set resource content
                BalloonNotification = new NotifyIcon
                {
                    Visible = true,
                    Icon = icon,
                    BalloonTipTitle = title,
                    BalloonTipText = message
                };

                // Use Invoke or BeginInvoke to ensure ShowBalloonTip and related methods are called on the UI thread
                owner?.Invoke(new Action(() =>
                {
                    try
                    {
                        BalloonNotification.ShowBalloonTip(iTimeout);

                        Task.Run(() =>
                        {
                            Task.Delay(iTimeout).Wait();
                            BalloonNotification.Dispose();
                        });
                    }
                    catch (Exception ex) { }
                }));
            }
            #endregion

            #region [ Dispose Button - Begin ]
            private bool disposedValue;
            #region Upper Features
            /// <summary>
            /// The "this. Disposed" is used to detect redundant calls, and it is the actual method of implementing the release logic
            /// </summary>
            /// <param name="disposing"></param>
            protected virtual void Dispose(bool disposing)
            {
                // Disposes the NotifyIcon whether or not the call comes from Dispose(), so the
                // icon is removed from the tray in both cases.
                if (!disposedValue)
                {
                    if (disposing)
                    {
                        // Release managed resources
                        BalloonNotification?.Dispose();
                    }
                    BalloonNotification?.Dispose();


                    disposedValue = true;
                }
            }
            public void Dispose()
            {
                // Ohne dies zu ändern, fügen Sie den obigen Code zum Bereinigen in die Dispose (bool disposing) -Methode ein.
                Dispose(disposing: true);
                GC.SuppressFinalize(this);
            }
            #endregion
            #endregion [ Dispose Button - End ]
        }

        #region Attributes
        /// <summary>
        /// The shared hidden form, created once by the first static balloon call that has neither
        /// an owner nor a context and reused by every later call of that kind.
        /// </summary>
        private static Form _form;
        #endregion

    }

}
