// Stand-in for the WinRT types that 014_Toast calls (Windows 10 only): Windows.Foundation,
// Windows.Data.Xml.Dom and Windows.UI.Notifications. Only the members Program.cs uses.
using System;

namespace Windows.Foundation
{
    /// <summary>Stand-in for the WinRT event handler type.</summary>
    public delegate void TypedEventHandler<TSender, TResult>(TSender sender, TResult args);
}

namespace Windows.Data.Xml.Dom
{
    /// <summary>Stand-in for the WinRT XML document that carries a toast's content.</summary>
    public class XmlDocument
    {
        internal readonly System.Xml.XmlDocument Document = new System.Xml.XmlDocument();

        public void LoadXml(string xml)
        {
            Document.LoadXml(xml);
        }
    }
}

namespace Windows.UI.Notifications
{
    /// <summary>Stand-in for a WinRT toast: its XML content, expiry and activation event.</summary>
    public class ToastNotification
    {
        public ToastNotification(Windows.Data.Xml.Dom.XmlDocument content)
        {
            Content = content ?? throw new ArgumentNullException(nameof(content));
        }

        public Windows.Data.Xml.Dom.XmlDocument Content { get; }

        public DateTimeOffset? ExpirationTime { get; set; }

        public event Windows.Foundation.TypedEventHandler<ToastNotification, object> Activated;
    }
}
