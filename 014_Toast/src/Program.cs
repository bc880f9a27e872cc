/*
 * Shows one Windows toast notification built from command-line arguments, and loads dependent
 * libraries from resources embedded in the executable when the runtime cannot locate them. Main
 * hooks FindDLL before creating Toast, so the library types that ShowToast uses can be resolved
 * through it. ShowToast reads the message, the expiry seconds and the title by position, builds
 * the toast XML, shows it and then pauses before returning. Any exception inside ShowToast is
 * swallowed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Toolkit.Uwp.Notifications;
using Windows.Data.Xml.Dom;
using Windows.Foundation;
using Windows.UI.Notifications;
using System.Reflection;
using System.Resources;

namespace Toast
{
    class Program
    {
        /// <summary>
        /// Cache keyed by simple assembly name, so each embedded library is loaded once and later
        /// resolve requests get the same Assembly instance.
        /// </summary>
        private static Dictionary<String, Assembly> _libs =
        new Dictionary<string, Assembly>();

        static void Main(string[] cmdArgs)
        {
            AppDomain.CurrentDomain.AssemblyResolve += FindDLL;
            Toast toast = new Toast();
            toast.ShowToast(cmdArgs);
        }

        private static Assembly FindDLL(object sender, ResolveEventArgs args)
        {
            var name = new AssemblyName(args.Name).Name;

            if (_libs.ContainsKey(name))
                return _libs[name];
            else
            {
                string nameSpace = Assembly.GetExecutingAssembly().GetName().Name;
                AssemblyName aName = new AssemblyName(args.Name);
                string path = nameSpace + "." + aName.Name + ".dll";

                using (var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(path))
                {
                    // The stream is null when no resource has that name, so a missing embedded
                    // library returns null and leaves resolution to the runtime.
                    if (stream == null)
                        return null;
                    // Reads the whole resource into memory and loads it from bytes; the cache
                    // entry is only added after a successful load.
                    var assembly = Assembly.Load(new BinaryReader(stream).ReadBytes((int)stream.Length));
                    _libs[name] = assembly;
                    return assembly; 
                }
            }
        }

        private static void Toast_Activated(ToastNotification sender, object args)
        {


        }

        class Toast
        {
            public void ShowToast(string[] cmdArgs)
            {
                try
                {
                    string message = "Reminder";
                    int delaySec = 0;
                    string title = "";
                    // The help check below tests this first argument, so help is shown only when
                    // the help flag comes first.
                    if (cmdArgs.Length >= 1) message = cmdArgs[0];

                    //--help
                    if (message == "--help" || message == "--h" || message == "/help")
                    {
                        Console.WriteLine("Help:");
                        Console.WriteLine("Toast.exe Message [DelayInSeconds] [Title]");
                        Console.WriteLine("");
                        Console.WriteLine("Example:");
                        Console.WriteLine("Toast.exe \"Hello World\" 5000 \"Message to the World!\"");

                        return;
                    }

                    //get delay in seconds
                    if (cmdArgs.Length >= 2) delaySec = int.Parse(cmdArgs[1]);

                    //get Title for the Toast
                    if (cmdArgs.Length >= 3) title = cmdArgs[2];

                    //Toast creation
                    ToastContentBuilder builder = new ToastContentBuilder();
                    builder.SetToastDuration(ToastDuration.Long);
                    // The title is added before the message, so an empty first text line is sent
                    // when no third argument is given.
                    builder.AddText(title);
                    builder.AddText(message);
                    ToastNotification toast = new ToastNotification(builder.GetToastContent().GetXml());
                    toast.Activated += Toast_Activated;
                    // The second argument sets expiry rather than a delay before showing, e.g. "5"
                    // makes the toast expire five seconds from now; a non-numeric value makes
                    // int.Parse throw, which the catch below hides.
                    toast.ExpirationTime = DateTimeOffset.UtcNow.AddSeconds(delaySec);
                    ToastNotificationManagerCompat.CreateToastNotifier().Show(toast);
                    System.Threading.Thread.Sleep(2500); //WAit for the toast to finish
                }
                catch (Exception ex)
                {
                    // silent
                }

            }

        }
    }
}
