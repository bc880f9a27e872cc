/*
 * Keeps a most-recently-used file list that is bound to a menu item and persisted in the
 * application settings under a given key. The constructor builds the clsMRU, subscribes to its
 * clicks and loads the stored paths. Each add or remove saves the list straight back. Menu clicks
 * are passed on to the caller's delegate, and removing a path also shows a "file not found" error
 * dialog. When saving, only the last ten entries are kept.
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using GarroVik.Tools.Utilities;
using GarroVik.HSTouchTool.Properties;

namespace GarroVik.HSTouchTool
{
    internal class clsMRUHandler
    {
        /// <summary>
        /// Current list; RegisterMRUList replaces it, and the other members act on whichever
        /// instance is current.
        /// </summary>
        private clsMRU oFilesMRUList;
        public delegate void dMRUEvent(string sPath);
        private dMRUEvent dMRUEvt;
        /// <summary>
        /// Settings key used both to load and to save the list.
        /// </summary>
        private string sMRUConfigKey;
        private ToolStripMenuItem oToolStripMenuItem;

        /// <summary>
        /// The key and callback are stored before RegisterMRUList runs because it loads from
        /// sMRUConfigKey and clicks go to dMRUEvt.
        /// </summary>
        public clsMRUHandler(string sConfigKey, ToolStripMenuItem oTSMI, dMRUEvent dMRUEvt)
        {
            sMRUConfigKey = sConfigKey;
            this.dMRUEvt = dMRUEvt;
            oToolStripMenuItem = oTSMI;
            RegisterMRUList(oTSMI);
        }

        /// <summary>
        /// Creates a new clsMRU on the menu item, routes its clicks to eventMRUClick, and fills it
        /// from the settings.
        /// </summary>
        public clsMRU RegisterMRUList(ToolStripMenuItem oToolStripMenuItem)
        {
            oFilesMRUList = new clsMRU(oToolStripMenuItem);
            oFilesMRUList.eventMRUClick += eventMRUClick;
            LoadMRUList(sMRUConfigKey, oFilesMRUList);
            return oFilesMRUList;
        }

        /// <summary>
        /// Does nothing when no callback was given.
        /// </summary>
        public void eventMRUClick(string strMRUPath)
        {
            if (dMRUEvt is object)
            {
                dMRUEvt(strMRUPath);
            }
        }

        public void AddMRUFilePath(string sMRUFilePath)
        {
            oFilesMRUList.addMRUFilePath(sMRUFilePath);
            SaveMRUList(sMRUConfigKey, oFilesMRUList);
        }

        /// <summary>
        /// Saves the shortened list and then reports the path as missing or inaccessible, so
        /// callers use it when a listed file can't be opened.
        /// </summary>
        public void RemoveMRUFilePath(string sMRUFilePath)
        {
            oFilesMRUList.removeMRUFilePath(sMRUFilePath);
            SaveMRUList(sMRUConfigKey, oFilesMRUList);
            ShowMRUFileNotExists(sMRUFilePath);
        }

        private void ShowMRUFileNotExists(string sFilePath)
        {
            MessageBox.Show(string.Format("File   {0}   does not exist or access denied!", sFilePath), "File not found", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        #region MRUStuff
        /// <summary>
        /// Reads the stored collection, with an empty StringCollection as the default, and adds it
        /// only when it has entries. Returns false only when no list is given.
        /// </summary>
        private bool LoadMRUList(string sMRUConfigKey, clsMRU oMRUList)
        {
            bool bSuccess = true;
            if (oMRUList is object)
            {
                var oListOfFiles = clsSettings.getConfigStringCollection(Settings.Default, sMRUConfigKey, new StringCollection());
                if (oListOfFiles is object && oListOfFiles.Count > 0)
                {
                    oMRUList.addMRUFilePathList(oListOfFiles);
                }
            }
            else
            {
                bSuccess = false;
            }
            return bSuccess;
        }

        /// <summary>
        /// Returns false if the list or its menu is null or if copying throws. Otherwise it returns
        /// the result of the settings write.
        /// </summary>
        private bool SaveMRUList(string sMRUConfigKey, clsMRU oMRUList)
        {
            bool bSuccess = true;
            if (oMRUList != null && oMRUList.MenuList != null)
            {
                var oStringCollection = new StringCollection();
                try
                {
                    // The kept range is the tail of MruListArray: with 14 entries, SaveItems is 10
                    // and indices 4 to 13 are copied. With 5 or fewer entries, all are written as
                    // they are.
                    if (oMRUList.MruListArray.Count > 5)
                    {
                        int SaveItems;
                        if (oMRUList.MruListArray.Count > 10)
                        {
                            SaveItems = 10;
                        }
                        else
                        {
                            SaveItems = oMRUList.MruListArray.Count;
                        }

                        var ArrayStrMRUFileNames = new string[SaveItems];
                        Array.Copy((string[])oMRUList.MruListArray.ToArray(typeof(string)), oMRUList.MruListArray.Count - SaveItems, ArrayStrMRUFileNames, 0, SaveItems);
                        oStringCollection.AddRange(ArrayStrMRUFileNames);
                    }
                    else
                    {
                        oStringCollection.AddRange((string[])oMRUList.MruListArray.ToArray(typeof(string)));
                    }

                    bSuccess = clsSettings.setConfigStringCollection(Settings.Default, sMRUConfigKey, oStringCollection);

                }
                catch (Exception)
                {
                    bSuccess = false;

                }
            }
            else
            {
                bSuccess = false;
            }
            return bSuccess;
        }
        #endregion MRUStuff
    }
}
