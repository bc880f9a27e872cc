/*
 * Drives clsMRU against a bare ToolStripMenuItem and reads back the visible drop-down items. The
 * menu stays disabled while the list is empty. New or repeated paths go to the top, and labels are
 * numbered from "&1." to "&5.". A click raises eventMRUClick with the full path.
 */
using System.Collections.Specialized;
using System.Linq;
using System.Windows.Forms;
using GarroVik.Tools2.Utilities;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class MRUTests
    {
        private static string[] Shown(ToolStripMenuItem menu)
        {
            // Hidden items stay in DropDownItems with Available set to false, so only the
            // available ones count as shown.
            return menu.DropDownItems.Cast<ToolStripItem>().Where(i => i.Available).Select(i => i.Text).ToArray();
        }

        [Fact]
        public void NewestPathComesFirstAndAClickHandsOnItsFullPath()
        {
            var menu = new ToolStripMenuItem("Recent files");
            var mru = new clsMRU(menu);
            Assert.False(menu.Enabled);

            mru.addMRUFilePathList(new StringCollection { "a.lpt", "b.lpt", "c.lpt" });
            // Each listed path goes in front, which leaves the order c, b, a. Re-adding "a.lpt"
            // moves it to the top instead of storing it twice, giving a, c, b.
            mru.addMRUFilePath("a.lpt");
            Assert.True(menu.Enabled);
            Assert.Equal(new[] { "&1. a.lpt", "&2. c.lpt", "&3. b.lpt" }, Shown(menu));

            string clicked = null;
            mru.eventMRUClick += path => clicked = path;
            // Index 1 is "&2. c.lpt", and the handler receives the path without the number prefix.
            menu.DropDownItems[1].PerformClick();
            Assert.Equal("c.lpt", clicked);
        }

        [Fact]
        public void OnlyFiveAreShownAndLongPathsAreShortened()
        {
            var menu = new ToolStripMenuItem("Recent files");
            var mru = new clsMRU(menu);
            // The path is 3 + 60 + 14 = 77 characters long, long enough to be shortened.
            string longPath = "C:\\" + new string('x', 60) + "\\parameter.lpt";
            mru.addMRUFilePath(longPath);
            for (int i = 1; i <= 5; i++)
                mru.addMRUFilePath("f" + i + ".lpt");
            // Six paths are stored but only five appear, because the long path is the oldest and
            // is hidden.
            Assert.Equal(new[] { "&1. f5.lpt", "&2. f4.lpt", "&3. f3.lpt", "&4. f2.lpt", "&5. f1.lpt" }, Shown(menu));

            mru.removeMRUFilePath("f5.lpt");
            string[] shown = Shown(menu);
            Assert.Equal(5, shown.Length);
            // Removing f5.lpt brings the long path up into fifth place. It shows as its first 23
            // characters, " .. ", and its last 42 characters: 69 characters instead of 77.
            Assert.Equal("&5. " + longPath.Substring(0, 23) + " .. " + longPath.Substring(longPath.Length - 42), shown[4]);
            // The tooltip keeps the full, unshortened path.
            Assert.Equal(longPath, menu.DropDownItems[4].ToolTipText);
        }

        [Fact]
        public void RemovingTheLastPathHidesItsItemAndDisablesTheMenu()
        {
            var menu = new ToolStripMenuItem("Recent files");
            var mru = new clsMRU(menu);
            mru.addMRUFilePath("a.lpt");
            mru.removeMRUFilePath("a.lpt");
            Assert.Empty(Shown(menu));
            Assert.False(menu.Enabled);
        }
    }
}
