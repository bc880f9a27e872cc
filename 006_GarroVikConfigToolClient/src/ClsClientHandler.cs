/*
 * Sends a command line to a separate server process over a named pipe and turns the outcome into
 * an EnumCommunicationErrors code. Execute reads the pipe name and timeouts from this assembly's
 * .config file and sorts the arguments into local switches (help, error codes, start, exit,
 * restart, message box) and pass-through commands. It then finds or launches the server executable
 * and connects to it. Each request goes through SendMessageWait, which puts the awaited message ID
 * in shared fields and polls until NamedPipeMessageReceivedEvent stores the reply in a dictionary
 * and flags it. Later task messages update oClientServerState and signal oAutoResetEvent, and each
 * return of Execute passes through CloseCMD.
 */
using GarroVik.NamedPipeHandler;

using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace GarroVik.ConfigToolClient
{
    public class ClsClientHandler
    {
        #region Constants

        /// <summary>
        /// Used without extension as the process name for Process.GetProcessesByName, and with
        /// ".exe" as the file name appended to a directory path.
        /// </summary>
        const string C_CONFIGTOOL_NAME = "ConfigTool";
        const string C_CONFIGTOOL_EXE = C_CONFIGTOOL_NAME + ".exe";

        // config file parameters
        const string C_APPSETTINGS_PIPENAME = "AppSettings_PipeName";
        const string C_DEFAULT_PIPENAME = "LDConfigToolPipe";

        /// <summary>
        /// The same text serves two purposes: it is the argument given to the server executable
        /// when launching it, and it is one of the client switches that request a start.
        /// </summary>
        const string C_STARTSERVER_CMD = "/ctserver";

        /// <summary>
        /// Keys looked up in the settings section; Execute parses each value with int.Parse, so a
        /// non-numeric entry throws and ends Execute with GENERAL_ERROR.
        /// </summary>
        const string C_APPSETTINGS_ServerStartTimeout = "AppSettings_ServerStart_Timeout";          // in ms
        const string C_APPSETTINGS_ServerCMDTimeout = "AppSettings_ServerCMD_Timeout";              // in ms
        const string C_APPSETTINGS_ServerTaskTimeout = "AppSettings_ServerTask_Timeout";            // in ms
        const string C_APPSETTINGS_ServerReStartTimeout = "AppSettings_ServerReStart_Timeout";      // in ms
        const string C_APPSETTINGS_ServerEXITCMDTimeout = "AppSettings_ServerExitCMD_Timeout";      // in ms

        /// <summary>
        /// Fallbacks used when a key is absent or the config file cannot be read.
        /// </summary>
        const int C_DEFAULT_SERVER_START_TIMEOUT = 30000;      // = 30s
        const int C_DEFAULT_SERVER_CMD_TIMEOUT = 3000;          // =  3s
        const int C_DEFAULT_SERVER_TASK_TIMEOUT = 90000;        // = 90s
        const int C_DEFAULT_SERVER_EXITCMD_TIMEOUT = 10000;      // = 10s
        const int C_DEFAULT_SERVER_RESTART_TIMEOUT = 2500;      // =  2,5s

        #endregion Constants     

        #region Internal structures, enums, or variables

        /// <summary>
        /// Written only by the pipe event handlers and read by Execute after the task wait; idle is
        /// the starting value because it is the enum's first member.
        /// </summary>
        enum ClientServerStateEnum { idle, server_disconnected, task_in_progress, task_finished }
        enum ESettingsSectionGroup { ApplicationSettings, UserSettings }

        /// <summary>
        /// Created in Execute, so it is null before the first call; the finalizer and
        /// UnregisterEvents check for that.
        /// </summary>
        clsNamedPipeClient oNamedPipeClient;

        /// <summary>
        /// Set to true by the matching switches in Execute. Nothing resets them, so they carry over
        /// between Execute calls on one instance.
        /// </summary>
        bool bMessagebox;
        bool bShowHelp;
        bool bShowErrorCodes;
        bool bStartServer;
        bool bExitServer;
        bool bRestart;

        /// <summary>
        /// When true, CloseCMD ends the whole process with the result code instead of returning it.
        /// </summary>
        bool bCloseApp;
        /// <summary>
        /// When true, the catch blocks rethrow instead of falling back to a default value or an
        /// error code.
        /// </summary>
        bool ThrowExceptions;

        /// <summary>
        /// Created unsignalled in each Execute run. The event handlers Set it when a task finishes,
        /// the server disconnects, or a message is answered with NAck. Execute waits on it after
        /// the server acknowledges a command line.
        /// </summary>
        AutoResetEvent oAutoResetEvent;

        #endregion Internal structures, enums, or variables

        #region Globals

        /// <summary>
        /// Holds either a directory or a full path to an .exe; Execute appends the executable name
        /// when the path does not end in ".exe".
        /// </summary>
        string sCTPath = System.AppDomain.CurrentDomain.BaseDirectory; // ConfigTool.exe default path is same dir as ConfigToolClientLib.dll
        string sNamedPipeName = C_DEFAULT_PIPENAME;
        int iServerStartTimeout = C_DEFAULT_SERVER_START_TIMEOUT;
        int iServerCMDTimeout = C_DEFAULT_SERVER_CMD_TIMEOUT;
        int iServerTaskTimeout = C_DEFAULT_SERVER_TASK_TIMEOUT;
        int iServerEXITCMDTimeout = C_DEFAULT_SERVER_EXITCMD_TIMEOUT;
        int iServerRestartTimeout = C_DEFAULT_SERVER_RESTART_TIMEOUT;

        /// <summary>
        /// Only changed through Interlocked.Increment in GetMessageID, so IDs stay distinct even if
        /// two threads ask at once.
        /// </summary>
        int iMessageCounter;
        /// <summary>
        /// Handshake between SendMessageWait and the receive handler. The sender sets these fields
        /// before writing to the pipe. The handler raises bAcknowledgmentReceived when a message
        /// with the ID sWaitMessageID arrives, and it clears bWaitForAcknowledge at that point.
        /// </summary>
        bool bWaitForAcknowledge;
        bool bAcknowledgmentReceived;
        string sWaitMessageID = "";
        /// <summary>
        /// Every valid incoming message, keyed by message ID; a later message with the same ID
        /// replaces the earlier one.
        /// </summary>
        Dictionary<string, clsCTCMD.S_CTCMD> oMessagesReceived = new Dictionary<string, clsCTCMD.S_CTCMD>();
        /// <summary>
        /// The last Result or ErrorLevelAck that arrived outside an awaited reply; Execute reads it
        /// once the task state is task_finished.
        /// </summary>
        clsCTCMD.S_CTCMD oResultMessage;

        ClientServerStateEnum oClientServerState;

        /// <summary>
        /// Separate locks: one guards the dictionary, one allows only one waiting send at a time so
        /// sWaitMessageID refers to one request, and one lets only one received message be handled
        /// at a time.
        /// </summary>
        object oMessageQueueLockObject = new object();
        object oSendMessageLockObject = new object();
        object oReceiveMessageLockObject = new object();

        #endregion Globals

        #region Constructor, Destructor

        /// <summary>
        /// Uses the application domain's base directory, so the server executable is expected next
        /// to the running application.
        /// </summary>
        public ClsClientHandler(bool bCloseAppOnError = false)
        {
            sCTPath = System.AppDomain.CurrentDomain.BaseDirectory;
            bCloseApp = bCloseAppOnError;
        }

        /// <summary>
        /// Detaches the handlers and closes the pipe. Every exception is swallowed, since an
        /// exception escaping a finalizer ends the process.
        /// </summary>
        ~ClsClientHandler()
        {
            try
            {
                UnregisterEvents();
                if (oNamedPipeClient != null)
                    oNamedPipeClient.Disconnect();
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// A relative path is resolved against the current directory at construction time. An
        /// invalid path throws, and the exception is passed on to the caller.
        /// </summary>
        public ClsClientHandler(string sConfigToolPath, bool bTriggerAppClose = false)
        {
            try
            {
                sCTPath = Path.GetFullPath(sConfigToolPath);
                bCloseApp = bTriggerAppClose;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion Constructor, Destructor

        #region Config reading

        /// <summary>
        /// Reads a value from this assembly's own .config file under
        /// GarroVik.ConfigToolClient.Properties.Settings; any failure, including a missing file or
        /// section, gives sDefault unless ThrowExceptions is set.
        /// </summary>
        string GetConfigurationEntry(string sKey, ESettingsSectionGroup oSection, string sDefault)
        {
            string sSectionName = "applicationSettings";
            // CodeBase is a file URI; LocalPath turns it into a file system path, and ".config" is
            // appended below, e.g. "Lib.dll" becomes "Lib.dll.config".
            string testPath = new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath;

            switch (oSection)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionName = "applicationSettings";
                    break;
                case ESettingsSectionGroup.UserSettings:
                    sSectionName = "userSettings";
                    break;
                default:
                    sSectionName = "applicationSettings";
                    break;
            }

            try
            {
                // Opening a file map this way loads that single file as a configuration,
                // independent of the host application's own config.
                Configuration cfg = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(testPath + ".config"));
                // GetSectionGroup gives null for an absent group, so a missing section ends in an
                // exception that the catch turns into sDefault.
                var settings = (ClientSettingsSection)cfg.GetSectionGroup(sSectionName).Sections.Get("GarroVik.ConfigToolClient.Properties.Settings");

                // Names are compared with Equals, so the match is exact and case-sensitive. When
                // no setting matches, the loop finishes and the method returns sDefault.
                foreach (SettingElement sValue in settings.Settings)
                {
                    if (sValue.Name.Equals(sKey))
                    {
                        // ValueXml is the <value> element; InnerText returns its raw text without
                        // type conversion.
                        return settings.Settings.Get(sKey).Value.ValueXml.InnerText;
                    }
                }
            }
            catch (Exception)
            {
                if (ThrowExceptions)
                    throw;
                return sDefault;
            }

            return sDefault;

        }

        #endregion Config reading

        #region Execute CMDLine

        /// <summary>
        /// Splits a single string at " /" boundaries first, e.g. "/a=1 /b" gives ["/a=1", "/b"],
        /// then runs the array overload.
        /// </summary>
        public EnumCommunicationErrors Execute(string args)
        {
            string[] sParsedArgs = SplitCMDLineParameter(args);

            return Execute(sParsedArgs);
        }

        /// <summary>
        /// Works through a fixed order. Config values are loaded first, then the arguments are
        /// sorted. Help, and then error codes, return without any pipe. Otherwise it connects and,
        /// if asked, restarts, then exits, starts, or forwards the remaining commands and waits for
        /// the task result.
        /// </summary>
        public EnumCommunicationErrors Execute(string[] args)
        {
            EnumCommunicationErrors iErrorLevel = EnumCommunicationErrors.OK;
            string sConfigToolPath;
            List<string> lstCommands;

            try
            {

                // The ".exe" test ignores case. For example, "C:\Tools" becomes
                // "C:\Tools\ConfigTool.exe", and "C:\Tools\" gets no second backslash.
                sConfigToolPath = sCTPath;
                if (!sCTPath.ToLower().EndsWith(".exe"))
                    sConfigToolPath = sCTPath + (!sCTPath.EndsWith("\\") ? "\\" : "") + C_CONFIGTOOL_EXE;

                // The config file is read again on every Execute call, so edits take effect
                // without a new instance.
                sNamedPipeName = GetConfigurationEntry(C_APPSETTINGS_PIPENAME, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_PIPENAME);
                iServerStartTimeout = int.Parse(GetConfigurationEntry(C_APPSETTINGS_ServerStartTimeout, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_SERVER_START_TIMEOUT.ToString()));
                iServerCMDTimeout = int.Parse(GetConfigurationEntry(C_APPSETTINGS_ServerCMDTimeout, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_SERVER_CMD_TIMEOUT.ToString()));
                iServerTaskTimeout = int.Parse(GetConfigurationEntry(C_APPSETTINGS_ServerTaskTimeout, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_SERVER_TASK_TIMEOUT.ToString()));
                iServerRestartTimeout = int.Parse(GetConfigurationEntry(C_APPSETTINGS_ServerReStartTimeout, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_SERVER_RESTART_TIMEOUT.ToString()));
                iServerEXITCMDTimeout = int.Parse(GetConfigurationEntry(C_APPSETTINGS_ServerEXITCMDTimeout, ESettingsSectionGroup.ApplicationSettings, C_DEFAULT_SERVER_EXITCMD_TIMEOUT.ToString()));

                lstCommands = new List<string>();

                // No arguments, or a first argument that is empty, returns USER_CANCEL. An empty
                // string passed to the string overload arrives here as [""] and ends the same way.
                if (args.Length > 0 && args[0] != "")
                {
                    foreach (string sCMD in args)
                    {
                        string sCommand = "";
                        string sParameter;

                        // Splits at the first '=' only. A token ending in '=' with nothing after
                        // it becomes "/help". A token starting with '=' has index 0 and is taken
                        // whole as the command.
                        int iIdentifierPos = sCMD.IndexOf('=');
                        if (iIdentifierPos > 0)
                        {
                            sCommand = sCMD.Substring(0, iIdentifierPos);
                            sCommand = sCommand.TrimEnd(' ');

                            if (sCMD.Length - iIdentifierPos - 1 > 0)
                                sParameter = sCMD.Substring(iIdentifierPos + 1, sCMD.Length - iIdentifierPos - 1);
                            else
                                sCommand = "/help";
                        }
                        else
                            sCommand = sCMD;

                        // Matching is case-insensitive. Unknown tokens go to lstCommands whole,
                        // with their original case and any "=value" part: "/Import=x" is forwarded
                        // as "/Import=x".
                        switch (sCommand.ToLower())
                        {
                            case "/help":
                            case "help":
                            case "--help":
                            case "/?":
                                bShowHelp = true;
                                break;
                            case "/errorcodes":
                            case "/showerrorcodes":
                                bShowErrorCodes = true;
                                break;
                            case C_STARTSERVER_CMD:
                            case "/startctserver":
                            case "/startserver":
                            case "/start":
                                bStartServer = true;
                                break;
                            case "/exitctserver":
                            case "/exitserver":
                            case "/exit":
                            case "exit":
                                bExitServer = true;
                                break;
                            case "/restartctserver":
                            case "/restartserver":
                                bRestart = true;
                                break;
                            case "/msg":
                            case "/msgbox":
                            case "/showmsgbox":
                                bMessagebox = true;
                                break;
                            default:
                                lstCommands.Add(sCMD);
                                break;
                        }

                    }
                }
                else
                {
                    return CloseCMD(EnumCommunicationErrors.USER_CANCEL, false);
                }

                // Help wins over every other switch. It prints to the console and returns OK
                // without touching the pipe or the server.
                if (bShowHelp)
                {
                    Console.WriteLine(GetHelpText());

                    return CloseCMD(EnumCommunicationErrors.OK, false);
                }
                if (bShowErrorCodes)
                {
                    // Runs the executable with "/errorcodes" and blocks until it exits; its exit
                    // code is cast directly to the result enum.
                    if (File.Exists(sConfigToolPath))
                    {
                        Process oCTServerProcess = new Process();
                        ProcessStartInfo oCTServerProcessStartInfo = new ProcessStartInfo(sConfigToolPath)
                        {
                            Arguments = "/errorcodes",
                            UseShellExecute = true
                        };

                        oCTServerProcess = Process.Start(oCTServerProcessStartInfo);
                        oCTServerProcess.WaitForExit();

                        return CloseCMD((EnumCommunicationErrors)oCTServerProcess.ExitCode, false);
                    }

                    return CloseCMD(EnumCommunicationErrors.FILE_NOT_FOUND_ERROR, false);
                }

                // A new pipe client is made for each Execute call, and the handlers are attached
                // before the first Connect so that replies during the connection probe are caught.
                oNamedPipeClient = new clsNamedPipeClient(sNamedPipeName);

                // register event handler
                oNamedPipeClient.eMessageReceivedEvent += new clsNamedPipeClient.dMessageReceivedHandler(NamedPipeMessageReceivedEvent);
                oNamedPipeClient.eServerDisconnectedEvent += new clsNamedPipeClient.dServerDisconnectedHandler(NamedPipeServerDisconnectedEvent);

                // A process with the right name only suggests a server. brunning is confirmed
                // below by actually connecting, so a hung process counts as not running.
                Process[] CT = Process.GetProcessesByName(C_CONFIGTOOL_NAME);
                {
                    bool brunning = false;
                    if (CT != null)
                    {
                        foreach (Process oCTProcess in CT)
                        {
                            brunning = true;
                            break;
                        }
                    }

                    // Created signalled and reset at once, so it starts unsignalled and the later
                    // WaitOne blocks until a handler calls Set.
                    oAutoResetEvent = new AutoResetEvent(true);
                    oAutoResetEvent.Reset();

                    if (brunning)
                    {
                        brunning = CheckConnectServerRunning(5000);
                    }

                    // If nothing is running, restart just sets bStartServer and goes through the
                    // start branch below. If a server is running, it is asked to exit first and a
                    // new one is launched afterwards.
                    if (bRestart)
                    {
                        if (!brunning)
                        {
                            bStartServer = true;
                        }
                        else
                        {
                            // exit running CT server
                            clsCTCMD.S_CTCMD oExitMessageReceived = new clsCTCMD.S_CTCMD();

                            if (SendMessageWait(clsCTCMD.enCMD.ExitServer, "", ref oExitMessageReceived, iServerEXITCMDTimeout))
                            {
                                // Waits iServerRestartTimeout (default 2500 ms) between the exit
                                // reply and the relaunch, giving the old process time to release
                                // the pipe.
                                Thread.Sleep(iServerRestartTimeout);

                                // restart ConfigTool server
                                if (File.Exists(sConfigToolPath))
                                {
                                    Process oCTStartProcess = new Process();
                                    ProcessStartInfo oCTStartProcessStartInfo = new ProcessStartInfo(sConfigToolPath)
                                    {
                                        Arguments = C_STARTSERVER_CMD,
                                        UseShellExecute = true
                                    };

                                    oCTStartProcess = Process.Start(oCTStartProcessStartInfo);
                                    // WaitForInputIdle waits for the new process to reach an idle
                                    // message loop. CheckConnectServerRunning then polls the pipe
                                    // for up to iServerStartTimeout.
                                    oCTStartProcess.WaitForInputIdle();

                                    brunning = CheckConnectServerRunning(iServerStartTimeout);

                                    if (brunning)
                                        iErrorLevel = EnumCommunicationErrors.OK;
                                    else
                                        iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                                }
                                else
                                {
                                    iErrorLevel = EnumCommunicationErrors.FILE_NOT_FOUND_ERROR;
                                }

                            }
                            else
                            {
                                iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                            }
                        }
                    }

                    // Exit needs a running server. The exit request counts as successful only if a
                    // reply arrives within iServerEXITCMDTimeout.
                    if (bExitServer)
                    {
                        if (!brunning)
                        {
                            iErrorLevel = EnumCommunicationErrors.SERVER_NOT_RUNNING_ERROR;
                        }
                        else
                        {
                            // exit running CT server
                            clsCTCMD.S_CTCMD oExitMessageReceived = new clsCTCMD.S_CTCMD();

                            if (SendMessageWait(clsCTCMD.enCMD.ExitServer, "", ref oExitMessageReceived, iServerEXITCMDTimeout))
                            {
                                iErrorLevel = EnumCommunicationErrors.OK;
                            }
                            else
                            {
                                iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                            }
                        }
                    }
                    else if (bStartServer)
                    {
                        // Start is refused with SERVER_ALREADY_RUNNING_ERROR when a server already
                        // answers, so a second instance is never launched.
                        if (!brunning)
                        {
                            // start ConfigTool server
                            if (File.Exists(sConfigToolPath))
                            {
                                Process oCTStartProcess = new Process();
                                ProcessStartInfo oCTStartProcessStartInfo = new ProcessStartInfo(sConfigToolPath)
                                {
                                    Arguments = C_STARTSERVER_CMD,
                                    UseShellExecute = true
                                };

                                oCTStartProcess = Process.Start(oCTStartProcessStartInfo);
                                oCTStartProcess.WaitForInputIdle();

                                brunning = CheckConnectServerRunning(iServerStartTimeout);

                                if (brunning)
                                    iErrorLevel = EnumCommunicationErrors.OK;
                                else
                                    iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                            }
                            else
                            {
                                iErrorLevel = EnumCommunicationErrors.FILE_NOT_FOUND_ERROR;
                            }
                        }
                        else
                        {
                            // server already running
                            iErrorLevel = EnumCommunicationErrors.SERVER_ALREADY_RUNNING_ERROR;
                        }
                    }
                    else
                    {
                        // Forwarded commands are joined with single spaces, e.g. ["/a=1", "/b"]
                        // becomes "/a=1 /b"; any original spacing between them is lost.
                        string sCommandLine = string.Join(" ", lstCommands.ToArray());

                        // With no server found, one is launched automatically before the command
                        // is sent, as the help text describes.
                        if (!brunning) // start ConfigTool server if needed
                        {
                            // start ConfigTool server
                            if (File.Exists(sConfigToolPath))
                            {
                                Process oCTStartProcess = new Process();
                                ProcessStartInfo oCTStartProcessStartInfo = new ProcessStartInfo(sConfigToolPath)
                                {
                                    Arguments = C_STARTSERVER_CMD,
                                    UseShellExecute = true
                                };

                                oCTStartProcess = Process.Start(oCTStartProcessStartInfo);
                                oCTStartProcess.WaitForInputIdle();

                                brunning = CheckConnectServerRunning(iServerStartTimeout);
                            }
                            else
                            {
                                // FILE_NOT_FOUND_ERROR is set here and kept below, where
                                // brunning stays false.
                                iErrorLevel = EnumCommunicationErrors.FILE_NOT_FOUND_ERROR;
                            }
                        }

                        if (brunning)
                        {

                            // try send command
                            clsCTCMD.S_CTCMD oMessageReceived = new clsCTCMD.S_CTCMD();
                            // The first reply must come within iServerCMDTimeout (default 3000
                            // ms). CMDLineAck means the task was accepted, and TaskInProgress
                            // means the server is busy with another task.
                            if (SendMessageWait(clsCTCMD.enCMD.ProcessCMD, sCommandLine, ref oMessageReceived, iServerCMDTimeout))
                            {
                                // sendmessage CMDLine command
                                if (oMessageReceived.Valid && oMessageReceived.CTCMD == clsCTCMD.enCMD.CMDLineAck)
                                {
                                    // Each WaitOne lasts at most iServerTaskTimeout, but the loop
                                    // leaves only once a handler signals. The task timeout
                                    // therefore sets the length of each wait slice and does not
                                    // limit the total wait.
                                    while (!oAutoResetEvent.WaitOne(iServerTaskTimeout, true))
                                    {
                                        Thread.Sleep(1);
                                    }

                                    // The state the handler set before signalling decides the
                                    // code: task_finished reads oResultMessage, and a disconnect
                                    // maps to SERVER_DISCONNECTED_ERROR.
                                    switch (oClientServerState)
                                    {
                                        case ClientServerStateEnum.task_finished:
                                            if (oResultMessage.Valid)
                                            {
                                                switch (oResultMessage.CTCMD)
                                                {
                                                    case clsCTCMD.enCMD.Result:
                                                    case clsCTCMD.enCMD.ErrorLevelAck:
                                                        try
                                                        {
                                                            // Enum.Parse accepts a member name or a numeric
                                                            // string, so "OK" and "0" both parse. Any other text
                                                            // throws and leads to the explicit ErrorLevel
                                                            // request below.
                                                            iErrorLevel = (EnumCommunicationErrors)Enum.Parse(typeof(EnumCommunicationErrors), oResultMessage.Data);
                                                        }
                                                        catch (Exception)
                                                        {
                                                            // if no valid errorlevel code sent, try to get errorlevel code explicity asking for errorlevel("ErrorLevel"-command)
                                                            clsCTCMD.S_CTCMD oErrorResultMessage = new clsCTCMD.S_CTCMD();
                                                            // Because this request is an awaited reply, the
                                                            // handler returns early for it and does not change
                                                            // oResultMessage or the task state.
                                                            if (SendMessageWait(clsCTCMD.enCMD.ErrorLevel, "", ref oErrorResultMessage, iServerCMDTimeout))
                                                            {
                                                                if (oErrorResultMessage.Valid)
                                                                {
                                                                    if (oErrorResultMessage.CTCMD == clsCTCMD.enCMD.ErrorLevelAck)
                                                                    {
                                                                        try
                                                                        {
                                                                            iErrorLevel = (EnumCommunicationErrors)Enum.Parse(typeof(EnumCommunicationErrors), oErrorResultMessage.Data);
                                                                        }
                                                                        catch (Exception)
                                                                        {
                                                                            iErrorLevel = EnumCommunicationErrors.SERVER_INVALID_DATA_ERROR;
                                                                        }
                                                                    }
                                                                    else
                                                                    {
                                                                        iErrorLevel = EnumCommunicationErrors.SERVER_INVALID_DATA_ERROR;
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    iErrorLevel = EnumCommunicationErrors.SERVER_INVALID_DATA_ERROR;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                iErrorLevel = EnumCommunicationErrors.SERVER_SEND_ERROR;
                                                            }
                                                        }
                                                        break;
                                                    default:
                                                        iErrorLevel = EnumCommunicationErrors.SERVER_INVALID_DATA_ERROR;
                                                        break;
                                                }
                                            }
                                            else
                                            {
                                                iErrorLevel = EnumCommunicationErrors.SERVER_SEND_ERROR;
                                            }
                                            break;
                                        case ClientServerStateEnum.task_in_progress:
                                            iErrorLevel = EnumCommunicationErrors.GENERAL_ERROR;
                                            break;
                                        case ClientServerStateEnum.server_disconnected:
                                            iErrorLevel = EnumCommunicationErrors.SERVER_DISCONNECTED_ERROR;
                                            break;
                                        default:
                                            iErrorLevel = EnumCommunicationErrors.GENERAL_ERROR;
                                            break;
                                    }
                                }
                                else if (oMessageReceived.Valid && oMessageReceived.CTCMD == clsCTCMD.enCMD.TaskInProgress)
                                {
                                    iErrorLevel = EnumCommunicationErrors.SERVER_TASK_IN_PROGRESS_ERROR;
                                }
                                else
                                {
                                    iErrorLevel = EnumCommunicationErrors.SERVER_SEND_ERROR;
                                }
                            }
                            else
                            {
                                iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                            }

                            // cleanup
                            UnregisterEvents();
                            oNamedPipeClient.Disconnect();
                        }
                        else if (iErrorLevel == EnumCommunicationErrors.OK)
                            iErrorLevel = EnumCommunicationErrors.SERVER_CONNECTION_ERROR;
                    }
                }

            }
            catch (System.ComponentModel.Win32Exception)
            {
                // Process.Start raises Win32Exception when the executable cannot be launched. Both
                // catch blocks give the same result.
                if (ThrowExceptions)
                    throw;

                iErrorLevel = EnumCommunicationErrors.GENERAL_ERROR;
            }
            catch (Exception)
            {
                if (ThrowExceptions)
                    throw;

                iErrorLevel = EnumCommunicationErrors.GENERAL_ERROR;
            }

            // The message box is shown only at this final return, so the help, error-code and
            // empty-argument returns never display it.
            return CloseCMD(iErrorLevel, bMessagebox);
        }

        private void UnregisterEvents()
        {
            // detach event handler
            if (oNamedPipeClient != null)
            {
                // Removing a new delegate instance works because delegates are equal when their
                // target and method are the same.
                oNamedPipeClient.eMessageReceivedEvent -= new clsNamedPipeClient.dMessageReceivedHandler(NamedPipeMessageReceivedEvent);
                oNamedPipeClient.eServerDisconnectedEvent -= new clsNamedPipeClient.dServerDisconnectedHandler(NamedPipeServerDisconnectedEvent);
            }
        }

        /// <summary>
        /// Cuts at each separator and keeps the separator's "/" with the following piece. "/a=1
        /// /b=x y /c" gives ["/a=1", "/b=x y", "/c"], so a value may contain spaces as long as it
        /// does not contain " /". A string without the separator is returned whole as one element.
        /// </summary>
        private string[] SplitCMDLineParameter(string sCMDLineParameter, string sAlternativeSeparator = "")
        {
            string[] sParsedCMDLine = new string[0];
            string sCMDSeparator = " /";

            // check if seperator (default is: " /")
            if (sAlternativeSeparator != "")
                sCMDSeparator = sAlternativeSeparator;

            if (sCMDLineParameter.Contains(sCMDSeparator))
            {
                bool bParsing = true;
                List<string> sList = new List<string>();

                // Leading spaces are trimmed, so with the default " /" the separator can never sit
                // at position 0. Trailing spaces stay, though, so "/exit " does not match the
                // "/exit" case in Execute.
                sCMDLineParameter = sCMDLineParameter.TrimStart(' ');

                while (bParsing)
                {
                    int iSeperatorPos = sCMDLineParameter.IndexOf(sCMDSeparator);

                    if (iSeperatorPos > 0)
                    {
                        string sCMD = sCMDLineParameter.Substring(0, iSeperatorPos);
                        sCMDLineParameter = sCMDLineParameter.Substring(iSeperatorPos, sCMDLineParameter.Length - iSeperatorPos);
                        sCMDLineParameter = sCMDLineParameter.TrimStart(' ');

                        sList.Add(sCMD);
                    }
                    else
                    {
                        // The last fragment is kept only if it starts with "/". A fragment without
                        // one can remain only when a custom separator is used.
                        if (sCMDLineParameter.StartsWith("/"))
                            sList.Add(sCMDLineParameter);

                        bParsing = false;
                    }
                }
                sParsedCMDLine = sList.ToArray();
            }
            else
            {
                sParsedCMDLine = new string[] { sCMDLineParameter };
            }

            return sParsedCMDLine;
        }

        private EnumCommunicationErrors CloseCMD(EnumCommunicationErrors iErrorLevel, bool bMessagebox = false)
        {
            // The text uses "\n\r" as its line break. The code is shown both as the member name
            // and as its number.
            if (bMessagebox)
                MessageBox.Show("Result: " + iErrorLevel.ToString() + "\n\r" + "Error-Code " + ((int)iErrorLevel).ToString());

            // ExitProcess does not return, so with bCloseApp set the return below is never
            // reached. Negative codes are made positive first, e.g. -3 exits with 3.
            if (bCloseApp)
                ExitProcess((uint)Math.Abs((long)iErrorLevel));

            return iErrorLevel;
        }

        /// <summary>
        /// The Win32 call ends the entire process with the given exit code.
        /// </summary>
        [DllImport("kernel32.dll")] extern static void ExitProcess(uint uExitCode);

        /// <summary>
        /// Lists only the server start, exit and restart switches plus /help and /errorcodes.
        /// Execute also accepts other spellings of these switches and the message-box switches.
        /// </summary>
        public string GetHelpText()
        {
            StringBuilder sHelp = new StringBuilder();

            sHelp.Append("Syntax:" + "\n\r" + "\n\r");

            sHelp.Append("ConfigToolClient.exe" + "\n\r");
            sHelp.Append(new string(Convert.ToChar("\t"), 2) + "/startctserver" + new string(Convert.ToChar("\t"), 1) + "... starts ConfigTool in server mode" + "\n\r" + new string(Convert.ToChar("\t"), 4) + "or returns error if CT server is running." + "\n\r");
            sHelp.Append(new string(Convert.ToChar("\t"), 2) + "/exitctserver" + new string(Convert.ToChar("\t"), 1) + "... exit currently running ConfigTool server" + "\n\r" + new string(Convert.ToChar("\t"), 4) + "or returns error if CT server is not running." + "\n\r");
            sHelp.Append(new string(Convert.ToChar("\t"), 2) + "/restartctserver" + new string(Convert.ToChar("\t"), 0) + "... closes and restarts ConfigTool in server mode" + "\n\r");

            sHelp.Append("\n\r" + "\n\r");

            sHelp.Append("Example:" + "\n\r");
            sHelp.Append("c:\\ConfigToolClient.exe " + "/startctserver" + "\n\r");

            sHelp.Append("\n\r" + "\n\r");

            sHelp.Append("\n\r" + "Note: Commands /startctserver, /exitctserver and /restartctserver can not be combined together or with any other CMDLine command" + "\n\r");
            sHelp.Append("\n\r" + "Note: ConfigTool server starts automatically at first use of ConfigToolClient if no ConfigTool server is active" + "\n\r");
            sHelp.Append("\n\r" + "Note: Always use absolute paths for CMDLine commands when you sent it via client" + "\n\r" + "\n\r" + "\n\r");

            sHelp.Append("ConfigToolClient.exe /help " + new string(Convert.ToChar("\t"), 1) + " ... to display this help page" + "\n\r");
            sHelp.Append("ConfigToolClient.exe /errorcodes " + new string(Convert.ToChar("\t"), 0) + "... to display possible error/return codes" + "\n\r");

            return sHelp.ToString();
        }

        /// <summary>
        /// Returns true at once when the first Connect succeeds, without a ping. Otherwise it makes
        /// up to iLoops tries, each either a Connect followed by a Ping with a 500 ms reply limit,
        /// or a 500 ms sleep when Connect fails. The default 5000 ms gives 10 tries.
        /// </summary>
        private bool CheckConnectServerRunning(int iTimeout = 5000)
        {
            bool brunning = false;
            const int iInterval = 500;

            brunning = oNamedPipeClient.Connect();

            // Number of 500 ms attempts, for example 30000 ms gives 60 loops; a timeout under 500
            // ms gives one loop.
            int iLoops = iTimeout >= iInterval ? iTimeout / iInterval : 1;

            if (!brunning)
            {
                for (int i = 0; brunning == false && i < iLoops; i++)
                {
                    brunning = oNamedPipeClient.Connect();

                    if (brunning)
                    {
                        clsCTCMD.S_CTCMD oReceivedMessage = new clsCTCMD.S_CTCMD();
                        brunning = SendMessageWait(clsCTCMD.enCMD.Ping, "", ref oReceivedMessage, iInterval);
                    }
                    else
                        Thread.Sleep(500);
                }
            }

            return brunning;
        }

        #endregion Execute CMDLine

        #region Message handling

        /// <summary>
        /// Combines the pipe client's hash code with a running counter, e.g. "12345678.1", then
        /// "12345678.2". Because each Execute call makes a new pipe client, the prefix changes
        /// between calls while the counter keeps rising.
        /// </summary>
        private string GetMessageID()
        {
            return oNamedPipeClient.GetHashCode().ToString() + "." + Interlocked.Increment(ref iMessageCounter).ToString();
        }

        private bool SendMessageWait(clsCTCMD.enCMD oCMD, string sData, ref clsCTCMD.S_CTCMD oReceivedMessage, int iTimeout = 3000)
        {
            return SendMessageWait(new clsCTCMD.S_CTCMD(GetMessageID(), oCMD, sData), ref oReceivedMessage, iTimeout);
        }

        /// <summary>
        /// An invalid message returns false without sending. The wait fields are set before the
        /// write, so a reply that arrives immediately is still matched. The method polls every 10
        /// ms until the reply flag rises or iTimeout elapses, e.g. about 300 checks for 3000 ms. On
        /// success the reply is taken out of the dictionary.
        /// </summary>
        private bool SendMessageWait(clsCTCMD.S_CTCMD oMessage, ref clsCTCMD.S_CTCMD oReceivedMessage, int iTimeout = 3000)
        {
            if (!oMessage.Valid)
                return false;

            lock (oSendMessageLockObject)
            {
                bWaitForAcknowledge = true;
                bAcknowledgmentReceived = false;
                sWaitMessageID = oMessage.MessageID;

                try
                {
                    if (!oNamedPipeClient.SendMessage(oMessage.RawMessage))
                        return false;

                    bool bTimeout = false;
                    DateTime oTimeout = DateTime.Now;

                    // wait for ack or timeout
                    while (!bAcknowledgmentReceived & !bTimeout)
                    {
                        bTimeout = DateTime.Now >= oTimeout.AddMilliseconds(iTimeout);
                        Thread.Sleep(10);
                    }

                    // return received message
                    if (bAcknowledgmentReceived)
                        DequeueReceivedMessage(oMessage.MessageID, ref oReceivedMessage);
                    
                    // timeout or no ack
                    return bAcknowledgmentReceived;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Sends without waiting for or matching any reply. The receive handler uses this form to
        /// answer unexpected messages with NAck.
        /// </summary>
        private bool SendMessage(clsCTCMD.enCMD odtcmd)
        {
            return SendMessage(odtcmd, "");
        }

        private bool SendMessage(clsCTCMD.enCMD odtcmd, string strdata)
        {
            return SendMessage(new clsCTCMD.S_CTCMD(GetMessageID(), odtcmd, strdata));
        }

        private bool SendMessage(clsCTCMD.S_CTCMD oMessage)
        {
            return oNamedPipeClient.SendMessage(oMessage.RawMessage);
        }

        /// <summary>
        /// Invalid messages are not stored. When an ID is already present, its entry is replaced,
        /// so the dictionary never throws on duplicates.
        /// </summary>
        private bool EnqueueReceivedMessage(clsCTCMD.S_CTCMD oReceivedMessage)
        {
            if (oReceivedMessage.Valid)
            {
                lock (oMessageQueueLockObject)
                {
                    if (oMessagesReceived.ContainsKey(oReceivedMessage.MessageID))
                        oMessagesReceived.Remove(oReceivedMessage.MessageID);

                    oMessagesReceived.Add(oReceivedMessage.MessageID, oReceivedMessage);
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Removes the entry it returns, so each reply can be taken only once. A missing ID leaves
        /// oReceivedMessage as a new empty message and returns false.
        /// </summary>
        private bool DequeueReceivedMessage(string sMessageID, ref clsCTCMD.S_CTCMD oReceivedMessage)
        {
            oReceivedMessage = new clsCTCMD.S_CTCMD();
            lock (oMessageQueueLockObject)
            {
                if (oMessagesReceived.ContainsKey(sMessageID))
                {
                    oReceivedMessage = oMessagesReceived[sMessageID];
                    oMessagesReceived.Remove(sMessageID);
                    return true;
                }
                else
                    oReceivedMessage = new clsCTCMD.S_CTCMD();
            }
            return false;
        }

        #endregion Message handling

        #region NamedPipe event handling

        /// <summary>
        /// Records the disconnect and wakes the task wait in Execute, which maps this state to
        /// SERVER_DISCONNECTED_ERROR.
        /// </summary>
        private void NamedPipeServerDisconnectedEvent()
        {
            oClientServerState = ClientServerStateEnum.server_disconnected;

            oAutoResetEvent.Set();
        }

        /// <summary>
        /// Every valid message is first stored in the dictionary. If it is the reply
        /// SendMessageWait is waiting for, only the flag is raised and the task state is not
        /// touched. Other messages are dispatched by command type, and invalid ones are answered
        /// with NAck.
        /// </summary>
        private void NamedPipeMessageReceivedEvent(string sReceivedmessage)
        {
            lock (oReceiveMessageLockObject)
            {
                clsCTCMD.S_CTCMD oReceivedMessage = new clsCTCMD.S_CTCMD(sReceivedmessage, true);

                if (oReceivedMessage.Valid)
                {
                    EnqueueReceivedMessage(oReceivedMessage);

                    // discard message if not awaited
                    if (bWaitForAcknowledge)
                    {
                        // Inside this block bWaitForAcknowledge and Valid are both already true,
                        // so the result reduces to comparing the message ID with sWaitMessageID.
                        bAcknowledgmentReceived = bWaitForAcknowledge && oReceivedMessage.Valid && oReceivedMessage.MessageID == sWaitMessageID;

                        // Once the awaited reply is matched, waiting stops, so a later message
                        // with the same ID is dispatched normally.
                        bWaitForAcknowledge = bWaitForAcknowledge && !bAcknowledgmentReceived;

                        if (bAcknowledgmentReceived)

                            return;
                    }

                    switch (oReceivedMessage.CTCMD)
                    {
                        // These types are stored but change no state and do not signal, so the
                        // task wait in Execute keeps blocking.
                        case clsCTCMD.enCMD.NAck:
                        case clsCTCMD.enCMD.LoginAck:
                        case clsCTCMD.enCMD.CMDLineAck:
                        case clsCTCMD.enCMD.EnquireVersion:
                        case clsCTCMD.enCMD.EnquireVersionAck:

                            break;
                        // Saves the message for Execute to read after the wait; the state is set
                        // before Set, so Execute sees task_finished when it wakes.
                        case clsCTCMD.enCMD.Result:
                        case clsCTCMD.enCMD.ErrorLevelAck:

                            oResultMessage = oReceivedMessage;
                            oClientServerState = ClientServerStateEnum.task_finished;

                            oAutoResetEvent.Set();

                            break;
                        case clsCTCMD.enCMD.TaskInProgress:
                            oClientServerState = ClientServerStateEnum.task_in_progress;

                            oAutoResetEvent.Set();

                            break;
                        case clsCTCMD.enCMD.ServerDisconnect:
                            oClientServerState = ClientServerStateEnum.server_disconnected;

                            oAutoResetEvent.Set();

                            break;
                        // An unexpected command is answered with NAck and wakes the task wait
                        // without changing the state. On a fresh instance that state is idle,
                        // which Execute maps to GENERAL_ERROR.
                        default:

                            SendMessage(clsCTCMD.enCMD.NAck);

                            oAutoResetEvent.Set();

                            break;
                    }
                }
                else
                {
                    // A message that does not parse as valid is answered with NAck, and the task
                    // wait is woken in the same way as in the default case.
                    SendMessage(clsCTCMD.enCMD.NAck);

                    oAutoResetEvent.Set();
                }
            }
        }

        #endregion NamedPipe event handling
    }
}
