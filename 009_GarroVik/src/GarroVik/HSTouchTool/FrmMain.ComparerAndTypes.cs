using System;
using System.Collections;
using System.Windows.Forms;
using GarroVik.UserControls;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Sorts the list view items of the button list by the buttons in their tags
        /// </summary>
        private class ButtonComparer : IComparer
        {
            private SortOrder oSortOrder;
            private int iComparisonResult;

            /// <summary>
            /// Initializes a new instance of the <see cref="ButtonComparer"/> class without sorting.
            /// </summary>
            public ButtonComparer()
            {
                oSortOrder = SortOrder.None;
            }
            /// <summary>
            /// Initializes a new instance of the <see cref="ButtonComparer"/> class.
            /// </summary>
            /// <param name="sortOrder">The sort order.</param>
            public ButtonComparer(SortOrder sortOrder)
            {
                oSortOrder = sortOrder;
            }

            /// <summary>
            /// Compares two list view items by key and coordinates of their buttons.
            /// </summary>
            /// <param name="x">first list view item</param>
            /// <param name="y">second list view item</param>
            /// <returns>comparison result according to the sort order</returns>
            public int Compare(object x, object y)
            {
                if (((ListViewItem)x).Tag == null && ((ListViewItem)x).Tag == null) { return 0; }
                // Tags must hold SButton instances; any other tag type throws an
                // InvalidCastException.
                SButton oButtonX = (SButton)((ListViewItem)x).Tag;
                SButton oButtonY = (SButton)((ListViewItem)y).Tag;

                // Order by key code, then by the upper-left corner, then by the lower-right
                // corner; within a corner X is compared before Y.
                if ((byte)oButtonX.Key > (byte)oButtonY.Key) { iComparisonResult = 1; }
                else if ((byte)oButtonX.Key < (byte)oButtonY.Key) { iComparisonResult = -1; }
                else if (oButtonX.X1 != oButtonY.X1) { iComparisonResult = (oButtonX.X1 > oButtonY.X1) ? 1 : -1; }
                else if (oButtonX.Y1 != oButtonY.Y1) { iComparisonResult = (oButtonX.Y1 > oButtonY.Y1) ? 1 : -1; }
                else if (oButtonX.X2 != oButtonY.X2) { iComparisonResult = (oButtonX.X2 > oButtonY.X2) ? 1 : -1; }
                else if (oButtonX.Y2 != oButtonY.Y2) { iComparisonResult = (oButtonX.Y2 > oButtonY.Y2) ? 1 : -1; }
                else { iComparisonResult = 0; }

                // SortOrder.None makes every pair compare equal, so the parameterless comparer
                // imposes no order.
                switch (oSortOrder)
                {
                    case SortOrder.Ascending:
                        return iComparisonResult;
                    case SortOrder.Descending:
                        // Descending only flips the sign of the ascending result.
                        return -1 * iComparisonResult;
                    default:
                        return 0;
                }
            }
        }

        private delegate void CallDelegate();
        private delegate void CallDelegateShowError(string sMessage, bool bError);
        private delegate void CallDelegateString(string s);

        /// <summary>
        /// Connection state of the control box
        /// </summary>
        public enum EnConnState
        {
            Disconnected = 0,
            Connected = 1,
            BootloaderConnected = 2,
        }

        private enum EnThreadState
        {
            SLEEP = 0,
            DISCONNECTED = 1,
            CONNECTED_ISALIVE = 2,
            CONNECTED_BOOTLOADER = 3,
            DOWNLOADING_TASK = 4,
            UPLOADING_TASK = 5,
            VERIFYING_TASK = 6,
            FLASHING_TASK = 7,
            PERFORMING_TASK = 8,
            PERFORMING_TASK_FINISHED = 9,
            FINISHED_TASK = 10,
        }

        /// <summary>
        /// State of the connection to the control box
        /// </summary>
        public struct SCBConnectionState
        {
            /// <summary>
            /// Version and ConfigRevision are reference types and stay null until assigned.
            /// </summary>
            public EnConnState State;
            public GarroVik.Communication.Base.DataTypes.EDevice ConnectedDevice;
            public GarroVik.Communication.Base.CB.IControlBox Controlbox;
            public GarroVik.Communication.Base.DataTypes.EBootloaderClasses ConnectedBootloader;
            public GarroVik.Communication.Base.BL.IBootloader Bootloader;
            public Version Version;
            public Version ConfigRevision;
        }

        private delegate void dDragNDrop(string sDragDrop);
    }
}
