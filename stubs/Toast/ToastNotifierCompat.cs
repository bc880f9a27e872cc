// Stand-in for the toast notifier of Microsoft.Toolkit.Uwp.Notifications (its Windows build
// registers the app with the Windows notification system and shows the toast there). Here the
// notifier writes the toast it is given to the console: its text lines, duration and expiry.
using System;
using System.Linq;
using System.Xml;
using Windows.UI.Notifications;

namespace Microsoft.Toolkit.Uwp.Notifications
{
    public static class ToastContentExtensions
    {
        /// <summary>The toast's XML as a WinRT document (an instance method of ToastContent on Windows).</summary>
        public static Windows.Data.Xml.Dom.XmlDocument GetXml(this ToastContent content)
        {
            var doc = new Windows.Data.Xml.Dom.XmlDocument();
            doc.LoadXml(content.GetContent());
            return doc;
        }
    }

    public static class ToastNotificationManagerCompat
    {
        public static ToastNotifierCompat CreateToastNotifier()
        {
            return new ToastNotifierCompat(Console.Out);
        }
    }

    public class ToastNotifierCompat
    {
        private readonly System.IO.TextWriter output;

        internal ToastNotifierCompat(System.IO.TextWriter output)
        {
            this.output = output;
        }

        /// <summary>Shows the toast: the first text line as its title, the others as its text.</summary>
        public void Show(ToastNotification toast)
        {
            XmlElement root = toast.Content.Document.DocumentElement;
            string[] lines = root.SelectNodes("visual/binding/text").Cast<XmlNode>().Select(n => n.InnerText).ToArray();
            string duration = root.GetAttribute("duration");
            output.WriteLine("Toast");
            output.WriteLine("  title:    " + (lines.Length > 0 ? lines[0] : ""));
            output.WriteLine("  text:     " + string.Join(Environment.NewLine + "            ", lines.Skip(1)));
            output.WriteLine("  duration: " + (duration == "" ? "short" : duration));
            output.WriteLine("  expires:  " + (toast.ExpirationTime.HasValue ? toast.ExpirationTime.Value.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ss zzz") : "never"));
        }
    }
}
