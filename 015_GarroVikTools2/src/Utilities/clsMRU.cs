using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    /// Most recently used file list shown as items of a drop down menu
    /// </summary>
    public class clsMRU
    {
        /// <summary>
        /// Receives the full path of the clicked item, not its shortened menu label.
        /// </summary>
        public delegate void dMRUClickDelegate(string message);
        public event dMRUClickDelegate eventMRUClick;

        /// <summary>
        /// These hold the full path shown in each visible slot, newest first, and are refreshed by
        /// buildMRU.
        /// </summary>
        string strMRUPath1;
        string strMRUPath2;
        string strMRUPath3;
        string strMRUPath4;
        string strMRUPath5;

        /// <summary>
        /// The newest path is kept at the end of the list. Display order is the reverse of storage
        /// order.
        /// </summary>
        readonly ArrayList alMRUList;

        /// <summary>
        /// Supports up to 5 recent files
        /// </summary>
        public const int C_SUPPORTEDMENUITEMS = 5;

        /// <summary>
        /// This is the target label length used by shortenPath. With 65, a long path keeps 23
        /// leading and 42 trailing characters.
        /// </summary>
        private int intMRULength = 65;

        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.ToolStripDropDownItem oMRUMenu;
        private System.Windows.Forms.ToolStripDropDownItem oMRUItem1;
        private System.Windows.Forms.ToolStripDropDownItem oMRUItem2;
        private System.Windows.Forms.ToolStripDropDownItem oMRUItem3;
        private System.Windows.Forms.ToolStripDropDownItem oMRUItem4;
        private System.Windows.Forms.ToolStripDropDownItem oMRUItem5;

        /// <summary>
        /// The menu item must already exist. The five child slots are added to it right away, and
        /// the menu starts disabled until a path is added.
        /// </summary>
        public clsMRU(ToolStripDropDownItem oMRUMenuItem)
        {
            this.alMRUList = new ArrayList(C_SUPPORTEDMENUITEMS);
            this.oMRUMenu = oMRUMenuItem;

            this.InitializeMru();
        }

        /// <summary>
        /// Creates the MRU menu items and adds them to the MRU menu.
        /// </summary>
        private void InitializeMru()
        {
            // This creates a container, but the menu items created below are not added to it.
            this.components = new System.ComponentModel.Container();

            this.oMRUItem1 = new ToolStripMenuItem();
            this.oMRUItem2 = new ToolStripMenuItem();
            this.oMRUItem3 = new ToolStripMenuItem();
            this.oMRUItem4 = new ToolStripMenuItem();
            this.oMRUItem5 = new ToolStripMenuItem();

            // Slot order here sets the order on screen: slot 1 is the newest path.
            this.oMRUMenu.DropDownItems.AddRange(new ToolStripItem[] { this.oMRUItem1, this.oMRUItem2, this.oMRUItem3, this.oMRUItem4, this.oMRUItem5 });

            // The menu stays disabled until buildMRU sees at least one path.
            this.oMRUMenu.Enabled = false;

            // 
            // oMRUItem1
            // 
            this.oMRUItem1.Text = "&1. ";
            // Hidden until buildMRU fills it. The "&1" gives the item the keyboard accelerator 1.
            this.oMRUItem1.Visible = false;
            this.oMRUItem1.Enabled = true;
            this.oMRUItem1.Click += mruItem1_click;

            // 
            // oMRUItem2
            // 
            this.oMRUItem2.Text = "&2. ";
            this.oMRUItem2.Visible = false;
            this.oMRUItem2.Enabled = true;
            this.oMRUItem2.Click += mruItem2_click;
            // 
            // oMRUItem3
            // 
            this.oMRUItem3.Text = "&3. ";
            this.oMRUItem3.Visible = false;
            this.oMRUItem3.Enabled = true;
            this.oMRUItem3.Click += mruItem3_click;
            // 
            // oMRUItem4
            // 
            this.oMRUItem4.Text = "&4. ";
            this.oMRUItem4.Visible = false;
            this.oMRUItem4.Enabled = true;
            this.oMRUItem4.Click += mruItem4_click;
            // 
            // oMRUItem5
            // 
            this.oMRUItem5.Text = "&5. ";
            this.oMRUItem5.Visible = false;
            this.oMRUItem5.Enabled = true;
            this.oMRUItem5.Click += mruItem5_click;
        }

        /// <summary>
        /// This takes effect on the next rebuild. Labels already shown are not shortened again.
        /// </summary>
        public int MruItemLength
        {
            get => this.intMRULength;
            set => this.intMRULength = value;
        }

        /// <summary>
        /// This returns the live list, not a copy. Changes made through it do not update the menu
        /// until the next add or remove.
        /// </summary>
        public ArrayList MruListArray => this.alMRUList;

        public string MRUPath1 => this.strMRUPath1; 
        public string MRUPath2 => this.strMRUPath2; 
        public string MRUPath3 => this.strMRUPath3; 
        public string MRUPath4 => this.strMRUPath4; 
        public string MRUPath5 => this.strMRUPath5;

        public ToolStripDropDownItem MenuList => this.oMRUMenu;

        /// <summary>
        /// Adds files to the recently used files list.
        /// </summary>
        /// <param name="scFilePathList">Collection of files</param>
        public void addMRUFilePathList(StringCollection scFilePathList)
        {
            // Loop through collection..
            foreach(string strMRUValue in scFilePathList)
            {
                // If item currently exists then remove it and add to top
                if (this.alMRUList.Contains(strMRUValue))
                {
                    // Removing the path and adding it again moves a repeated path to the end,
                    // which makes it the newest.
                    this.alMRUList.Remove(strMRUValue);
                }

                // Paths later in the collection end up newer, so the last one becomes slot 1.
                this.alMRUList.Add(strMRUValue);

            }

            // The menu is rebuilt once after the whole batch, not after each path.
            this.buildMRU();
        }

        /// <summary>
        /// Adds the Most Recent used files location to the application
        /// </summary>
        /// <param name="strFilePath">Path of file</param>
        public void addMRUFilePath(string strFilePath)
        {
            // If item currently exists then remove it and add to top
            if (this.alMRUList.Contains(strFilePath))
            {
                // Contains and Remove use string equality, so paths that differ only in letter
                // case are kept as separate entries.
                this.alMRUList.Remove(strFilePath);
            }

            this.alMRUList.Add(strFilePath);
                        
            this.buildMRU();
        }

        public void removeMRUFilePath(string strFilePath)
        {
            // If item currently exists then remove it
            if (this.alMRUList.Contains(strFilePath))
            {
                this.alMRUList.Remove(strFilePath);
            }

            // The menu is rebuilt even if the path was not in the list.
            this.buildMRU();
        }

        private void hideAllMRUs()
        {
            this.oMRUItem1.Visible = false;
            this.oMRUItem2.Visible = false;
            this.oMRUItem3.Visible = false;
            this.oMRUItem4.Visible = false;
            this.oMRUItem5.Visible = false;
        }

        private void buildMRU()
        {
            // With an empty list, every slot is hidden and the menu is disabled again.
            if (this.alMRUList.Count > 0)
            {
                // Enable the MRU Menu Item
                this.oMRUMenu.Enabled = true;
                // We loop the MRU array and set the visible property to false
                this.hideAllMRUs();

                // This walks backwards from the newest entry. Each pass steps index down by one
                // while i counts slots up from zero.
                int index = this.alMRUList.Count - 1;
                for (int i = 0; i < C_SUPPORTEDMENUITEMS; index--, i++)
                {
                    // This skips slots beyond the number of stored paths, so index never goes
                    // below zero. For example, with 2 paths, only slots 1 and 2 become visible
                    // again after the hide above.
                    if (i <= this.alMRUList.Count - 1)
                    {
                        switch (i)
                        {
                            case 0:
                                this.oMRUItem1.Text = "&1. " + this.shortenPath(this.alMRUList[index].ToString());
                                // The tooltip and Tag keep the full path, while Text shows the
                                // shortened form.
                                this.oMRUItem1.ToolTipText = alMRUList[index].ToString();
                                this.strMRUPath1 = (string)this.alMRUList[index];
                                this.oMRUItem1.Tag = this.alMRUList[index].ToString();
                                this.oMRUItem1.Visible = true;
                                break;
                            case 1:
                                this.oMRUItem2.Text = "&2. " + this.shortenPath(this.alMRUList[index].ToString());
                                this.oMRUItem2.ToolTipText = alMRUList[index].ToString();
                                this.strMRUPath2 = (string)this.alMRUList[index];
                                this.oMRUItem2.Tag = this.alMRUList[index].ToString();
                                this.oMRUItem2.Visible = true;
                                break;
                            case 2:
                                this.oMRUItem3.Text = "&3. " + this.shortenPath(this.alMRUList[index].ToString());
                                this.oMRUItem3.ToolTipText = alMRUList[index].ToString();
                                this.strMRUPath3 = (string)this.alMRUList[index];
                                this.oMRUItem3.Tag = this.alMRUList[index].ToString();
                                this.oMRUItem3.Visible = true;
                                break;
                            case 3:
                                this.oMRUItem4.Text = "&4. " + this.shortenPath(this.alMRUList[index].ToString());
                                this.oMRUItem4.ToolTipText = alMRUList[index].ToString();
                                this.strMRUPath4 = (string)this.alMRUList[index];
                                this.oMRUItem4.Tag = this.alMRUList[index].ToString();
                                this.oMRUItem4.Visible = true;
                                break;
                            case 4:
                                this.oMRUItem5.Text = "&5. " + this.shortenPath(this.alMRUList[index].ToString());
                                this.oMRUItem5.ToolTipText = alMRUList[index].ToString();
                                this.strMRUPath5 = (string)this.alMRUList[index];
                                this.oMRUItem5.Tag = this.alMRUList[index].ToString();
                                this.oMRUItem5.Visible = true;
                                break;
                        }
                    }
                }
            }
            else
            {
                this.hideAllMRUs();
                this.oMRUMenu.Enabled = false;
            }
        }

        /// <summary>
        /// Shortens a path longer than the MRU item length by keeping its
        /// start and end and putting " .. " in between.
        /// </summary>
        /// <param name="strMRUValue">MRU String to factor</param>
        /// <returns>Returns a specified length string</returns>
        private string shortenPath(string strMRUValue)
        {
            // Math.Round uses banker's rounding by default. For 65, 22.75 becomes 23 and 42.25
            // becomes 42, so the two sides add back up to the length.
            int intLeftSide = (int)Math.Round(this.intMRULength * .35, 0);
            int intRightSide = (int)Math.Round(this.intMRULength * .65, 0);

            // Only paths longer than the right-hand share are cut. With the default of 65, a path
            // of 42 characters or fewer is returned unchanged.
            if ((strMRUValue.Length - intRightSide) > 0)
            {
                string strShortened = strMRUValue.Substring(strMRUValue.Length - intRightSide);
                // Example: a 100-character path becomes its first 23 characters, " .. ", and its
                // last 42 characters, 69 characters in all.
                return strMRUValue.Substring(0, intLeftSide) + " .. " + strShortened;
            }

            return strMRUValue;
        }

        /// <summary>
        /// Raises an event whenever an MRU is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mruItem1_click(object sender, System.EventArgs e)
        {
            // This raises the event only if there is a subscriber. It passes the path stored at
            // the last rebuild.
            if (this.eventMRUClick != null)
                eventMRUClick(this.MRUPath1);
        }

        /// <summary>
        /// Raises an event whenever an MRU is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mruItem2_click(object sender, System.EventArgs e)
        {
            if (this.eventMRUClick != null)
                eventMRUClick(this.MRUPath2);
        }

        /// <summary>
        /// Raises an event whenever an MRU is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mruItem3_click(object sender, System.EventArgs e)
        {
            if (this.eventMRUClick != null)
                eventMRUClick(this.MRUPath3);
        }

        /// <summary>
        /// Raises an event whenever an MRU is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mruItem4_click(object sender, System.EventArgs e)
        {
            if (this.eventMRUClick != null)
                eventMRUClick(this.MRUPath4);
        }

        /// <summary>
        /// Raises an event whenever an MRU is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mruItem5_click(object sender, System.EventArgs e)
        {
            if (this.eventMRUClick != null)
                eventMRUClick(this.MRUPath5);
        }
    }
}
