using System;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GarroVik.Tools2.Utilities;

namespace GarroVik.Tools2.Example
{
    /// <summary>
    /// Example of GarroVik.Tools2: zip round trip, MRU list and date-time parsing with made-up input.
    /// </summary>
    internal static class Program
    {
        private static void Main()
        {
            // Zip: one text entry saved with a password and loaded back; a wrong password fails.
            string zip = Path.Combine(Path.GetTempPath(), "tools2example_" + Guid.NewGuid().ToString("N") + ".zip");
            Console.WriteLine("zip save: " + clsZipFileHandler.SaveZipFile("<license>demo</license>", zip, "license.xml", "secret"));
            string text = null;
            Console.WriteLine("zip load: " + clsZipFileHandler.LoadZipFile(ref text, zip, "license.xml", "secret") + " " + text);
            Console.WriteLine("zip load, wrong password: " + clsZipFileHandler.LoadZipFile(ref text, zip, "license.xml", "wrong"));
            File.Delete(zip);

            // MRU: the recent-files menu, newest first; a click hands on the full path.
            ToolStripMenuItem menu = new ToolStripMenuItem("Recent files");
            clsMRU mru = new clsMRU(menu);
            mru.addMRUFilePathList(new StringCollection { "a.lpt", "b.lpt", "c.lpt" });
            mru.addMRUFilePath("a.lpt");
            Console.WriteLine("mru: " + string.Join(" ", menu.DropDownItems.Cast<ToolStripItem>().Where(i => i.Available).Select(i => i.Text)));
            mru.eventMRUClick += path => Console.WriteLine("mru: clicked " + path);
            menu.DropDownItems[1].PerformClick();

            // Date-time parser (internal; WindowsNotification's reminders call it).
            MethodInfo parse = typeof(clsConvert).Assembly.GetType("GarroVik.Tools2.DateTimeParser.DateTimeParser").GetMethod("ParseCustomDateTime");
            foreach (string input in new[] { "morgen 1430", "today 9", "01.02.24@09:05", "abc" })
                Console.WriteLine("date-time \"" + input + "\": " + parse.Invoke(null, new object[] { input }));
        }
    }
}
