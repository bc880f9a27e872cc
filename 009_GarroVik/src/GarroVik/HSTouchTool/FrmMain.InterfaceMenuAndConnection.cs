/*
 * Builds the Interface menu from the detected ports and gives COM and LIN-type ports Ctrl+digit
 * shortcut keys. It also keeps the selected port, its open state and the enabled and checked state
 * of the port entries in step. ReinitCOMPorts closes the port, detects ports again, can cycle the
 * devices through the clsTools devcon helpers, rebuilds the menu and reopens the previous or first
 * free port. BackgroundThread polls the open port through a state machine held in
 * CBConnectionCheckState: it finds a control box or a bootloader, publishes the result in
 * ConnectionState, then watches it stay alive or runs a queued flashing, download, upload or
 * verify task. The state setter serialises changes under _sync and keeps the poller from
 * overwriting a running or queued task.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;
using System.Timers;
using System.Runtime.CompilerServices;


#region These must be included in projects for additional functionality!
using GarroVik.Tools.Utilities;
using GarroVik.UserControls;
using System.ComponentModel.Design;
using System.Drawing.Design;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Adapter;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using System.Drawing.Text;
using GarroVik.UserControls.EnhancedDrawingArea;
#endregion

namespace GarroVik.HSTouchTool
{
  public partial class FrmMain : GarroVik.UserControls.clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
  {
    #region Event handling

    /// <summary>
    /// Runs ReinitCOMPorts with its defaults: one devcon cycle over all ports, a menu rebuild and a
    /// reopen.
    /// </summary>
    private void ReInitComPortsDevconMenuItem_Click(object sender, EventArgs e)
    {
      ReinitCOMPorts();
    }

    /// <summary>
    /// With update false this removes the old port entries and queries the ports itself, ignoring
    /// the sPorts argument. With update true the existing entries stay and only sPorts is used. If
    /// sPorts is null, the entry loop throws and its catch swallows the error, so no entries are
    /// added and only the status label and open/close state are refreshed.
    /// </summary>
    private void InitInterfaceMenu(bool update = false, string[] sPorts = null)
    {
      // Items are collected here and removed later, because removing them from DropDownItems while
      // enumerating it would break the enumerator.
      List<ToolStripItem> oEntriesToRemove = new List<ToolStripItem>();
      // Chooses the layout further down: true pads the space between port name and shortcut so
      // every label reaches the width iMaxSize.
      bool bMultilineEntries = true;
      // Each entry is {port name, shortcut display text, digit string}; the digit string is the
      // key used in dictPortShortcuts.
      List<string[]> oList = new List<string[]>();
      // Pixel widths in the menu font: widest port name, widest shortcut text and widest combined
      // label.
      int iMaxTextSize = 0;
      int iMaxTextSize2 = 0;
      int iMaxSize = 0;

      Font oFont = InterfaceMainMenuItem.Font;

      // Minimum number of spaces between a port name and its shortcut text.
      int iSpaces = 4;

      // Counts USB-LL/LIN ports in the order they appear; its value picks the digit for that
      // port's shortcut.
      int iLinCounter = 0;

      try
      {
        foreach (ToolStripItem item in InterfaceMainMenuItem.DropDownItems)
        {
          if (item is ToolStripMenuItem)
          {
            bool canRemove;
            // An item whose Tag parses as a bool is a fixed menu entry and is kept. Port entries
            // carry the port name as Tag, which does not parse, so they are removed, and so are
            // items with no Tag. Separators and other non-menu items are never collected.
            if (item.Tag != null && bool.TryParse(item.Tag.ToString(), out canRemove))
            {
              // Dont remove items, that can not be removed
            }
            else
              oEntriesToRemove.Add(item);
          }
        }
      }
      catch (Exception) { }

      if (!update)
      {
        // Entfernen der alten Einträge
        try
        {
          foreach (ToolStripMenuItem item in oEntriesToRemove)
          {
            InterfaceMainMenuItem.DropDownItems.Remove(item);
          }
        }
        catch (Exception) { }

        // Ermitteln der Schnittstellen
        try
        {
          // Only this path queries the ports; in update mode the caller's list is used as given.
          sPorts = Communication.Communication.GetAvailableCOMPorts(EPortDetectionMethod.INSTALL_INFORMATION, filter);
        }
        catch (Exception) { }
      }

      // Anlegen der neuen Einträge
      try
      {
        foreach (string sPort in sPorts)
        {
          try
          {
            string hkeys = "";

            // Example: "COM12" parses to 12, giving the digits '1' and '2', shortcut text for
            // Ctrl+1 and Ctrl+2, and hkeys "12". A port matching neither this prefix nor the LIN
            // prefixes gets no menu entry.
            if (sPort.ToUpper().StartsWith("COM".ToUpper()))
            {
              int iCOMCounter = -1;

              // A suffix that is not a number, or is empty, fails the parse, and the port is left
              // out. Leading zeros disappear: "COM03" becomes 3.
              if (int.TryParse(sPort.ToUpper().Replace("COM".ToUpper(), ""), out iCOMCounter))
              {
                List<string> values = new List<string>();

                foreach (char item in iCOMCounter.ToString().ToCharArray())
                {
                  // Skips the minus sign in case the parse produced a negative number such as
                  // "COM-1".
                  if (Char.IsNumber(item))
                  {
                    // Addition binds tighter than |, so this is Keys.Control | (Keys.D0 + digit),
                    // the key for that digit with Ctrl.
                    values.Add(TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString(Keys.Control | Keys.D0 + Convert.ToInt32(item.ToString())));
                    hkeys += item.ToString();
                  }
                }

                string shortcuts = string.Join(", ", values.ToArray());

                oList.Add(new string[] { sPort, shortcuts, hkeys });

                int sizeText = TextRenderer.MeasureText(sPort, oFont).Width;
                int sizeText2 = TextRenderer.MeasureText(shortcuts, oFont).Width;
                int size = TextRenderer.MeasureText(sPort + new String(Convert.ToChar(" "), iSpaces) + shortcuts, oFont).Width;

                if (iMaxTextSize < sizeText)
                  iMaxTextSize = sizeText;

                if (iMaxTextSize2 < sizeText2)
                  iMaxTextSize2 = sizeText2;

                if (iMaxSize < size)
                  iMaxSize = size;
              }
            }

            // These ports are numbered by iLinCounter and not by their name.
            if (sPort.ToUpper().StartsWith("USB-LL".ToUpper()) || sPort.ToUpper().StartsWith("LIN".ToUpper()) || sPort.ToUpper().StartsWith("LIN-LL".ToUpper()))
            {
              // Only the first ten such ports (counter 0 to 9) get shortcuts. All of them get the
              // combined Shift/Space/Control key text and a "0". From the second port on,
              // Ctrl+counter is added as well, so the third LIN port (counter 2) gets hkeys "02".
              if (iLinCounter >= 0 && iLinCounter <= 9)
              {
                List<string> values = new List<string>();
                values.Add(TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString(Keys.ShiftKey | Keys.Space | Keys.Control));

                hkeys += "0";

                if (iLinCounter > 0)
                {
                  values.Add(TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString(Keys.Control | Keys.D0 + iLinCounter));

                  hkeys += iLinCounter.ToString();
                }

                string shortcuts = string.Join(", ", values.ToArray());

                oList.Add(new string[] { sPort, shortcuts, hkeys });

                int sizeText = TextRenderer.MeasureText(sPort, oFont).Width;
                int sizeText2 = TextRenderer.MeasureText(shortcuts, oFont).Width;
                int size = TextRenderer.MeasureText(sPort + new String(Convert.ToChar(" "), iSpaces) + shortcuts, oFont).Width;

                if (iMaxTextSize < sizeText)
                  iMaxTextSize = sizeText;

                if (iMaxTextSize2 < sizeText2)
                  iMaxTextSize2 = sizeText2;

                if (iMaxSize < size)
                  iMaxSize = size;
              }
              else
              {
                // The eleventh and later LIN ports are listed without shortcut text and with an
                // empty key string.
                oList.Add(new string[] { sPort, "", "" });

                int sizeText = TextRenderer.MeasureText(sPort, oFont).Width;

                if (iMaxTextSize < sizeText)
                  iMaxTextSize = sizeText;

                if (iMaxSize < sizeText)
                  iMaxSize = sizeText;
              }

              // Counts only LIN-type ports, so COM ports in between do not shift the LIN
              // numbering.
              iLinCounter++;
            }
          }
          catch (Exception) { }

        }
      }
      catch (Exception) { }

      // add new entries to interface menu
      try
      {
        if (bMultilineEntries)
        {
          oList.ForEach((a) =>
          {
            // The loop below starts at iSpaces spaces and adds one space per pass until the label
            // measures at least iMaxSize pixels, stopping after 100 passes. This lines up the
            // shortcut texts in a column only as closely as the width of a space allows.
            int iNum = 0;

            string sPaddedText = a[0];
            string sShortCutText = a[1];
            string sPaddedText2 = a[0] + new String(Convert.ToChar(" "), iSpaces) + a[1];
            
            do
            {
              // The label is rebuilt from the bare name on every pass, so iNum counts the extra
              // spaces beyond iSpaces.
              sPaddedText2 = sPaddedText + new String(Convert.ToChar(" "), iNum + iSpaces) + sShortCutText;
              
              iNum++;
            }
            while (TextRenderer.MeasureText(sPaddedText2, oFont).Width < iMaxSize && iNum < 100);

            // The Tag holds the bare port name. UpdateUsedCOMPortMenu compares it with COMPort,
            // and the next rebuild uses it to tell port entries from fixed ones.
            ToolStripMenuItem menuItem = new ToolStripMenuItem(string.Format("{0}", sPaddedText2), null, EvtCOMPortChange)
            {
              Tag = a[0]
            };
            
            InterfaceMainMenuItem.DropDownItems.Add(menuItem);
            
            // A key already in dictPortShortcuts keeps its existing item, so for duplicate keys
            // the first entry wins. When the dictionary is null, no shortcuts are registered.
            if (dictPortShortcuts != null && !dictPortShortcuts.ContainsKey(a[2]))
              dictPortShortcuts.Add(a[2], menuItem);
          });
        }
        else
        {
          oList.ForEach((a) =>
          {
            int iNum = 0;
            string sPaddedText = a[0];
            string sShortCutText = a[1];
            
            // Pads the port name with trailing spaces until it is as wide as the widest port name,
            // up to 100 spaces.
            do
            {
              sPaddedText = sPaddedText + " ";

              iNum++;
            }
            while (TextRenderer.MeasureText(sPaddedText, oFont).Width < iMaxTextSize && iNum < 100);

            ToolStripMenuItem menuItem = new ToolStripMenuItem(string.Format("{0}", new String(Convert.ToChar(" "), iSpaces) + "{1} ", sPaddedText, sShortCutText), null, EvtCOMPortChange)
            {
              Tag = a[0]
            };

            InterfaceMainMenuItem.DropDownItems.Add(menuItem);

            if (dictPortShortcuts != null && !dictPortShortcuts.ContainsKey(a[2]))
              dictPortShortcuts.Add(a[2], menuItem);
          });
        }
      }
      catch (Exception)
      {
        // The fallback clears every dropdown item, fixed ones included, and adds one plain item
        // per port. These items have no Tag, so UpdateUsedCOMPortMenu skips them and the next
        // rebuild removes them.
        InterfaceMainMenuItem.DropDownItems.Clear();

        sPorts.ToList().ForEach((a) =>
        {
          InterfaceMainMenuItem.DropDownItems.Add(string.Format("{0}", a), null, EvtCOMPortChange);
        });
      }

      // The status bar shows the selected port name whether or not the menu build succeeded.
      ToolStripStatusCOMPort.Text = COMPort;

      SetOpenCloseStateOfCOMPortMenuThreadSafe();
    }

    /// <summary>
    /// When called off the UI thread, Invoke runs the update on the UI thread and blocks the caller
    /// until it finishes.
    /// </summary>
    private void SetOpenCloseStateOfCOMPortMenuThreadSafe()
    {
      if (InvokeRequired)
      {
        Invoke((MethodInvoker)delegate
        {
          SetOpenCloseStateOfCOMPortMenu();
        });
      }
      else
        SetOpenCloseStateOfCOMPortMenu();
    }

    /// <summary>
    /// Same marshalling pattern as SetOpenCloseStateOfCOMPortMenuThreadSafe, applied to the enabled
    /// and checked state of the port entries.
    /// </summary>
    private void UpdateUsedCOMPortMenuThreadSafe()
    {
      if (InvokeRequired)
      {
        Invoke((MethodInvoker)delegate
        {
          UpdateUsedCOMPortMenu();
        });
      }
      else
        UpdateUsedCOMPortMenu();
    }

    /// <summary>
    /// Only items with a Tag are touched. The selected port stays enabled while it is open, and
    /// while closed it is enabled unless another app uses it. Other ports are enabled unless
    /// another app uses them. The setting skips that check entirely.
    /// </summary>
    private void UpdateUsedCOMPortMenu()
    {
      bool bDisablePortAvailabilityCheck = Properties.Settings.Default.AppSettinga_DisablePortAvailabilityCheck;

      foreach (ToolStripItem item in InterfaceMainMenuItem.DropDownItems)
      {
        try
        {
          ToolStripMenuItem interfaceMenuItem = item as ToolStripMenuItem;

          if (interfaceMenuItem != null)
          {
            if (item.Tag != null)
            {
              string sPortName = item.Tag.ToString();

              // The match here ignores case, but Checked below compares exactly. So Tag "COM3"
              // with COMPort "com3" is treated as the current port but is not checked.
              if (sPortName.ToUpper() == COMPort.ToUpper())
              {
                //more user friendly if user want to open a port that is used by another progam, enable a menu item
                if (!IsCOMPortOpen)
                  item.Enabled = bDisablePortAvailabilityCheck ? true : !CheckCOMPortUsedByOtherApp(sPortName);
                else
                  item.Enabled = true;
              }
              else
                item.Enabled = bDisablePortAvailabilityCheck ? true : !CheckCOMPortUsedByOtherApp(sPortName);

              interfaceMenuItem.Checked = (sPortName == COMPort);
            }
          }
        }
        catch (Exception) { }
      }
    }

    /// <summary>
    /// Order: remember the port, close it, detect ports, cycle the devices if asked, rebuild the
    /// menu, then restore the old port if it is still listed, otherwise pick the first free one,
    /// and finally open it. Each devcon call is followed by a 500 ms pause.
    /// </summary>
    public void ReinitCOMPorts(bool bDevconHandling = true, bool bDevconForKnownPortsOnly = false)
    {
      string sCurrCOMPort = COMPort;
      CloseCOMPort();

      // get newly available com ports
      try { COMPorts = Communication.Communication.GetAvailableCOMPorts(EPortDetectionMethod.INSTALL_INFORMATION, filter); }
      catch (Exception) { }

      // check if it is necessary to reinit com ports 
      if (bDevconHandling)
      {
        // For known ports only, each detected port is cycled on its own with reopen off, so
        // nothing opens before the menu rebuild. Otherwise a single all-ports cycle runs.
        if (bDevconHandling && bDevconForKnownPortsOnly)
        {
          foreach (string sPort in COMPorts)
          {
            DoDevConCOMPortHandling(sPort, false, false);
            Thread.Sleep(500);
          }
        }
        else
        {
          // An empty port name puts DoDevConCOMPortHandling into all-ports mode.
          DoDevConCOMPortHandling("", false, false);
          Thread.Sleep(500);
        }
      }

      // update 
      InitInterfaceMenu(false, null);

      // update com port of application
      try
      {
        // Assigning the same name back only refreshes the GUI state in the COMPort setter. A new
        // name from SetCOMPortToFirstAvailable runs UpdateGUICOMPortChange, which does not reopen
        // because the port is closed here. OpenCOMPort below does the opening.
        if (Array.IndexOf(COMPorts, sCurrCOMPort) >= 0)
        {
          COMPort = sCurrCOMPort;
        }
        else
        {
          SetCOMPortToFirstAvailable(COMPorts);
        }

        OpenCOMPort();
      }
      catch (Exception)
      {
        // After an error, a free port is selected but not opened.
        SetCOMPortToFirstAvailable(COMPorts);
      }
    }

    /// <summary>
    /// The first loop calls the clsTools devcon helper with true until it reports success, up to 6
    /// tries spaced 250 ms apart. The second loop calls it with false, up to 7 tries, each after a
    /// 250 ms wait. At worst that blocks for 6×250 + 7×250 = 3250 ms plus the calls. Only a success
    /// in the second loop returns true. While IsGUILocked is set the method returns false at once,
    /// and the finally block always releases the lock.
    /// </summary>
    public bool DoDevConCOMPortHandling(string strCOMPort = "", bool bReopenCOMPort = true, bool bPauseResumeCBThread = true)
    {
      bool success = false;

      // This is computed before strCOMPort is replaced by COMPort, so an empty argument still
      // means all ports.
      bool bAllPorts = strCOMPort == "";

      if (IsGUILocked)
        return false;

      try
      {
        IsGUILocked = true;

        if (strCOMPort == "")
        {
          strCOMPort = COMPort;
        }

        // The port is closed only if it is the target and open; in all-ports mode the target is
        // the current port.
        if (strCOMPort == COMPort && IsCOMPortOpen)
        {
          CloseCOMPort();
        }

        for (int numRetries = 0; numRetries <= 5; numRetries++)
        {
          if (bAllPorts)
          {
            if (clsTools.startDevConAllPorts(true))
              break;
          }
          else
          {
            // The device ID part comes from GetCOMPortHandler and is empty when the port is not
            // found.
            if (clsTools.startDevConSingleDevice(true, GetCOMPortHandler(strCOMPort)))
              break;
          }

          Thread.Sleep(250);
        }

        for (int numRetries = 0; numRetries <= 6; numRetries++)
        {
          Thread.Sleep(250);

          if (bAllPorts)
          {
            if (clsTools.startDevConAllPorts(false))
            {
              success = true;
              break;
            }
          }
          else
          {
            if (clsTools.startDevConSingleDevice(false, GetCOMPortHandler(strCOMPort)))
            {
              success = true;
              break;
            }
          }
        }

        // The port is reopened whether or not the cycle succeeded.
        if (bReopenCOMPort)
        {
          OpenCOMPort();
        }

      }
      finally
      {
        IsGUILocked = false;
      }

      return success;
    }

    /// <summary>
    /// Synchronized on an instance method locks the form instance for the whole call. The method
    /// looks the port up in the name-to-device-path list from clsSysInfo. By default it returns the
    /// second backslash-separated segment, so "A\B\C" gives "B". A path with fewer than two
    /// segments is returned whole, and an unknown port returns "".
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    protected internal string GetCOMPortHandler(string strCOMToSearch = "", bool bWholePNPDeviceIDPath = false)
    {
      string strCOMHandler = "";

      if (strCOMToSearch == "")
      {
        strCOMToSearch = COMPort;
      }

      {
        string[] parts;
        SortedList<string, string> sortListReturn = new SortedList<string, string>();

        clsSysInfo.getAvailableCOMPorts(ref sortListReturn, true);

        if (sortListReturn != null && sortListReturn.Count > 0 && sortListReturn.ContainsKey(strCOMToSearch))

        {
          strCOMHandler = sortListReturn[strCOMToSearch].ToString();
          
          if (!bWholePNPDeviceIDPath)
          {
            parts = strCOMHandler.Split('\\');
            if (parts.Length >= 2)
            {
              strCOMHandler = parts[1];
            }
          }
        }
      }

      return strCOMHandler;
    }

    /// <summary>
    /// Synchronized like GetCOMPortHandler. The parameter hides the COMPorts member. The first port
    /// not used by another app is assigned to COMPort, which closes and reopens the port and
    /// rebuilds the menu when the name changes. An empty list, or every port busy, returns false
    /// and leaves COMPort as it was.
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    protected internal bool SetCOMPortToFirstAvailable(string[] COMPorts)
    {
      bool success = false;

      if (COMPorts.Length > 0)
      {
        foreach (string port in COMPorts)
        {
          success = false;

          if (!CheckCOMPortUsedByOtherApp(port))
          {
            COMPort = port;
            success = true;

            break;
          }
        }
      }
      else
      {
        success = false;
      }

      return success;
    }



    /// <summary>
    /// Runs from the COMPort setter after the name changes. The open state is read before closing
    /// so the new port reopens only if the old one was open. It then rebuilds the menu in update
    /// mode.
    /// </summary>
    private void UpdateGUICOMPortChange(string sCOMPort)
    {
      bool bWasCOMPortOpen = IsCOMPortOpen;

      // Schnittstelle schließen
      CloseCOMPort();
      // The connection button shows the first of ConnectionImages while the port is switching.
      ToolStripDropDownButtonConnected.Image = ConnectionImages[0];

      // wenn Schnittstelle geöffnet war, neu öffnen
      if (bWasCOMPortOpen)
        OpenCOMPort();

      InitInterfaceMenu(update: true);
    }

    #endregion

    /// <summary>
    /// Width of the drawing area divided by 255, rounded to 6 decimals; a 510 px wide area gives
    /// 2.0.
    /// </summary>
    private double CorrectionX
    {
      get { return Math.Round(((Control)enhDrawingArea).Size.Width / 255.0, 6); }
    }

    /// <summary>
    /// Same factor for the height; a 255 px high area gives 1.0.
    /// </summary>
    private double CorrectionY
    {
      get { return Math.Round(((Control)enhDrawingArea).Size.Height / 255.0, 6); }
    }

    #region Events
    private void AboutMainSubMenuItem_Click(object sender, EventArgs e)
    {
      AboutBox aBox = new AboutBox();
      // ShowDialog blocks this handler until the box is closed.
      aBox.ShowDialog();
    }

    private void HelpMainMenuItem_Click(object sender, EventArgs e)
    {
      // The help file is looked up next to the executable and opened through the shell.
      Process.Start(Application.StartupPath + @"\HSTouchTool.chm");
    }
    #endregion

    #region COMPORT

    /// <summary>
    /// Loops until ThreadShouldStop is set, pausing iThreadInterationSleepTime after every pass.
    /// DISCONNECTED runs detection. The two connected states poll for liveness and drop back to
    /// DISCONNECTED with an empty ConnectionState when the device is lost. A *_TASK request
    /// switches to PERFORMING_TASK and runs the task on this thread. FINISHED_TASK returns to
    /// DISCONNECTED so detection runs again.
    /// </summary>
    public void BackgroundThread()
    {
      while (!ThreadShouldStop)
      {
        if (!IsCOMPortOpen)
        {
          // The setter ignores this while a task is queued or running, so closing the port cannot
          // abort a task's state.
          CBConnectionCheckState = EnThreadState.DISCONNECTED;

          EvtCBInfoUpdateThreadSafe();
        }
        else
        {
          switch (CBConnectionCheckState)
          {
            case EnThreadState.DISCONNECTED:
              try
              {
                // new connection state
                SCBConnectionState oNewConnectionState = new SCBConnectionState();

                // return value of initializiation
                EDevice retValInitControlbox = 0;

                // check for collision
                bool bBusCollisionDetected = false;

                // connection state is only published when the detection has been completed
                bool bSkipStateUpdate = false;

                // CAN ports search for control boxes and LIN ports for SW control boxes. Any other
                // port type leaves the result at 0 and falls through to the bootloader search.
                // The CAN port of 002 is the USB2LOGICdrive adapter (CAN boxes and the HS bus of
                // the handsets); its port type shows once USB2LOGICdrive.Connect found the adapter.
                if (CBCommunicationObject.SerialPort.PortType == EPortType.USB2LOGICDRIVE || CBCommunicationObject.SerialPort.PortType == EPortType.SocketCAN)
                {
                  // bBusCollisionDetected is filled in by the search but not acted on here.
                  retValInitControlbox = InitControlbox(EDeviceClasses.CONTROLBOX, true, ref bBusCollisionDetected);
                }

                if (CBCommunicationObject.SerialPort.PortType == EPortType.LIN || CBCommunicationObject.SerialPort.PortType == EPortType.LIN_Peak || CBCommunicationObject.SerialPort.PortType == EPortType.LIN_Vector || CBCommunicationObject.SerialPort.PortType == EPortType.SocketLIN)
                {
                  retValInitControlbox = InitControlbox(EDeviceClasses.SW_CONTROLBOX, true, ref bBusCollisionDetected);
                }

                // min one Controlbox found
                if (retValInitControlbox == EDevice.CONTROLBOX_OLD || retValInitControlbox == EDevice.SW_CONTROLBOX_OLD)
                {
                  // Each liveness test tries twice with the fast IsOnline check before giving up.
                  if (CheckCBIsAlive(true) || CheckCBIsAlive(true))
                  {
                    // Only moves out of DISCONNECTED; if another thread queued a task meanwhile,
                    // that state is kept.
                    if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                      CBConnectionCheckState = EnThreadState.CONNECTED_ISALIVE;

                    // ControlBox state
                    oNewConnectionState.State = EnConnState.Connected;
                    oNewConnectionState.Controlbox = Controlbox;
                    oNewConnectionState.ConnectedDevice = retValInitControlbox;

                    // ControlBox FW Version
                    oNewConnectionState.Version = Controlbox.ControlboxVersionInfo.FirmwareVersion;

                    // HSM config rev. 0.1.2, Touch UI config rev. 0.1
                    if (Controlbox.ControlboxVersionInfo.ConfigVersion.Build != -1)
                      oNewConnectionState.ConfigRevision = Controlbox.ControlboxVersionInfo.ConfigVersion;
                    else
                      oNewConnectionState.ConfigRevision = new Version(Controlbox.ControlboxVersionInfo.ConfigVersion.Major, Controlbox.ControlboxVersionInfo.ConfigVersion.Minor, 0);
                  }
                }

                // The OLD results were already handled above. The NEW kinds and the plain box and
                // handset kinds run the same alive check inline.
                switch (retValInitControlbox)
                {
                  case EDevice.CONTROLBOX_OLD:
                  case EDevice.SW_CONTROLBOX_OLD:
                    break;
                  case EDevice.CONTROLBOX_NEW:
                  case EDevice.SW_CONTROLBOX_NEW:
                  case EDevice.SW_CONTROLBOX_NEW_EX:
                    if (CheckCBIsAlive(true) || CheckCBIsAlive(true))
                    {
                      if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                        CBConnectionCheckState = EnThreadState.CONNECTED_ISALIVE;

                      // ControlBox state
                      oNewConnectionState.State = EnConnState.Connected;
                      oNewConnectionState.Controlbox = Controlbox;
                      oNewConnectionState.ConnectedDevice = retValInitControlbox;

                      // ControlBox FW Version
                      oNewConnectionState.Version = Controlbox.ControlboxVersionInfo.FirmwareVersion;

                      // HSM config rev. 0.1.2, Touch UI config rev. 0.1
                      if (Controlbox.ControlboxVersionInfo.ConfigVersion.Build != -1)
                        oNewConnectionState.ConfigRevision = Controlbox.ControlboxVersionInfo.ConfigVersion;
                      else
                        oNewConnectionState.ConfigRevision = new Version(Controlbox.ControlboxVersionInfo.ConfigVersion.Major, Controlbox.ControlboxVersionInfo.ConfigVersion.Minor, 0);
                    }
                    break;
                  case EDevice.CONTROLBOX:
                  case EDevice.SW_CONTROLBOX:
                  // 002 reports the handset it found, not a box kind: the TOUCH and TOUCH_UI handsets.
                  case EDevice.HSTOUCH:
                  case EDevice.HSTOUCH_UI:
                    if (CheckCBIsAlive(true) || CheckCBIsAlive(true))
                    {
                      if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                        CBConnectionCheckState = EnThreadState.CONNECTED_ISALIVE;

                      // ControlBox state
                      oNewConnectionState.State = EnConnState.Connected;
                      oNewConnectionState.Controlbox = Controlbox;
                      oNewConnectionState.ConnectedDevice = retValInitControlbox;

                      // Controlbox FW Version
                      oNewConnectionState.Version = Controlbox.ControlboxVersionInfo.FirmwareVersion;

                      // HSM config rev. 0.1.2, Touch UI config rev. 0.1
                      if (Controlbox.ControlboxVersionInfo.ConfigVersion.Build != -1)
                        oNewConnectionState.ConfigRevision = Controlbox.ControlboxVersionInfo.ConfigVersion;
                      else
                        oNewConnectionState.ConfigRevision = new Version(Controlbox.ControlboxVersionInfo.ConfigVersion.Major, Controlbox.ControlboxVersionInfo.ConfigVersion.Minor, 0);
                    }
                    break;
                  default:
                    // The default case covers 0 (nothing found) and any result not listed. The
                    // bootloader search runs only while the state is still DISCONNECTED. If
                    // another thread changed it during detection, the result is not published.
                    if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                    {
                      EBootloaderClasses retValBootloaderControlbox = 0;

                      // The USB2LOGICdrive adapter is tried first; the CAN and LIN searches run
                      // only if Connect reports false.
                      if (USB2LOGICdrive.Connect(CBCommunicationObject.SerialPort))
                        retValBootloaderControlbox = InitBootloader(EBootloaderClasses.BUSLOAD_USB2LOGIC_MICRO, EDeviceClassifications.ALL);
                      else if (CBCommunicationObject.SerialPort.PortType == EPortType.CAN || CBCommunicationObject.SerialPort.PortType == EPortType.SocketCAN)
                        retValBootloaderControlbox = InitBootloader(EBootloaderClasses.BUSLOAD | EBootloaderClasses.BUSLOAD_BYTESTUFFING | EBootloaderClasses.BUSLOAD_CAN, EDeviceClassifications.ALL);
                      else if (CBCommunicationObject.SerialPort.PortType == EPortType.LIN || CBCommunicationObject.SerialPort.PortType == EPortType.LIN_Peak || CBCommunicationObject.SerialPort.PortType == EPortType.LIN_Vector || CBCommunicationObject.SerialPort.PortType == EPortType.SocketLIN)
                        retValBootloaderControlbox = InitBootloader(EBootloaderClasses.BUSLOAD_LIN, EDeviceClassifications.CHIPLOAD);

                      // Any other result, including 0, leaves oNewConnectionState at its defaults,
                      // and those defaults are still published below.
                      switch (retValBootloaderControlbox)
                      {
                        case EBootloaderClasses.BUSLOAD:
                        case EBootloaderClasses.BUSLOAD_BYTESTUFFING:
                        case EBootloaderClasses.BUSLOAD_USB2LOGIC_MICRO:
                          // Bootloader alive?
                          if (CheckBLIsAlive())
                          {
                            if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                              CBConnectionCheckState = EnThreadState.CONNECTED_BOOTLOADER;

                            // save current connection state
                            oNewConnectionState.State = EnConnState.BootloaderConnected;
                            oNewConnectionState.Bootloader = Bootloader;
                            oNewConnectionState.ConnectedBootloader = retValBootloaderControlbox;

                            // Bootloader Version
                            oNewConnectionState.Version = Bootloader.BootloaderVersionInfo.SWVersion;
                          }
                          break;
                        case EBootloaderClasses.BUSLOAD_LIN:
                        case EBootloaderClasses.BUSLOAD_CAN:
                          // Bootloader alive?
                          if (CheckBLIsAlive())
                          {
                            if (CBConnectionCheckState == EnThreadState.DISCONNECTED)
                              CBConnectionCheckState = EnThreadState.CONNECTED_BOOTLOADER;

                            // save current connection state
                            oNewConnectionState.State = EnConnState.BootloaderConnected;
                            oNewConnectionState.Bootloader = Bootloader;
                            oNewConnectionState.ConnectedBootloader = retValBootloaderControlbox;

                            // Bootloader Version
                            oNewConnectionState.Version = Bootloader.BootloaderVersionInfo.SWVersion;
                          }
                          break;
                        default:
                          break;
                      }
                    }
                    else
                      bSkipStateUpdate = true;
                    break;
                }

                // Detection publishes even when nothing was found, replacing ConnectionState and
                // raising the info update with an empty text.
                if (!bSkipStateUpdate)
                {
                  // save current connection state
                  ConnectionState = oNewConnectionState;

                  EvtCBInfoUpdateThreadSafe("");
                }
              }
              catch (Exception) { }
              // The exception is swallowed to keep the thread alive. The state stays as it was, so
              // a DISCONNECTED state retries on the next pass.
              break;
            case EnThreadState.CONNECTED_ISALIVE:
              // The connection counts as lost only after two fast checks in a row fail.
              if (!CheckCBIsAlive(true) && !CheckCBIsAlive(true))
              {
                // ControlBox/available state
                ConnectionState = new SCBConnectionState();

                // Controlbox state
                EvtCBInfoUpdateThreadSafe("");

                CBConnectionCheckState = EnThreadState.DISCONNECTED;
              }
              break;
            case EnThreadState.CONNECTED_BOOTLOADER:
              if (!CheckBLIsAlive())
              {
                ConnectionState = new SCBConnectionState();
                EvtCBInfoUpdateThreadSafe("");

                CBConnectionCheckState = EnThreadState.DISCONNECTED;
              }
              break;
            case EnThreadState.FLASHING_TASK:
              // The setter accepts only PERFORMING_TASK while a task request is pending. Flashing
              // then runs on this thread, and the loop does no polling until it returns.
              CBConnectionCheckState = EnThreadState.PERFORMING_TASK;

              Flashing();
              break;
            case EnThreadState.DOWNLOADING_TASK:
              CBConnectionCheckState = EnThreadState.PERFORMING_TASK;

              Downloading();
              break;
            case EnThreadState.UPLOADING_TASK:
              CBConnectionCheckState = EnThreadState.PERFORMING_TASK;

              Uploading();
              break;
            case EnThreadState.VERIFYING_TASK:
              CBConnectionCheckState = EnThreadState.PERFORMING_TASK;

              Verifying();
              break;
            case EnThreadState.PERFORMING_TASK:
              // The state stays here until something sets PERFORMING_TASK_FINISHED, the only value
              // the setter accepts now.
              Thread.Sleep(iThreadSleepTime);
              break;
            case EnThreadState.PERFORMING_TASK_FINISHED:
              Thread.Sleep(iThreadSleepTime);
              break;
            case EnThreadState.FINISHED_TASK:
              // Returning to DISCONNECTED runs detection again, so the device state is re-read
              // after a task.
              CBConnectionCheckState = EnThreadState.DISCONNECTED;
              break;
            case EnThreadState.SLEEP:
            default:
              Thread.Sleep(iThreadSleepTime);
              break;
          }
        }

        // This pause applies in every state and adds to any iThreadSleepTime spent in the switch.
        Thread.Sleep(iThreadInterationSleepTime);
      }
    }

    private void UpdateConnectionState(SCBConnectionState oConnectionState)
    {
      switch (oConnectionState.State)
      {
        case EnConnState.Disconnected:
          break;
        case EnConnState.Connected:
          break;
        case EnConnState.BootloaderConnected:
          break;
      }
    }

    /// <summary>
    /// A class of 0 asks for any device; otherwise the search is limited to that class. Controlbox
    /// is refreshed after every search, whatever the result, so CheckCBIsAlive uses the latest
    /// interface.
    /// </summary>
    private EDevice InitControlbox(EDeviceClasses oLimitDetectedDeviceEnumClass, bool bFastMode, ref bool bBusCollisionDetected)
    {
      EDevice eRetDevice = 0;

      // search with given class parameter
      if (oLimitDetectedDeviceEnumClass != 0)
      {
        eRetDevice = CBCommunicationObject.GetConnectedDevice(oLimitDetectedDeviceEnumClass, bFastMode, out bBusCollisionDetected);
      }
      else
      {
        eRetDevice = CBCommunicationObject.GetConnectedDevice(bFastMode, out bBusCollisionDetected);
      }

      // get interface
      Controlbox = CBCommunicationObject.ControlBox;

      return eRetDevice;
    }

    /// <summary>
    /// Fast mode uses IsOnline; otherwise the IsAlive check is used. Both go through the Controlbox
    /// taken from the last InitControlbox.
    /// </summary>
    private bool CheckCBIsAlive(bool bFastMode)
    {
      bool bRet = false;

      if (bFastMode)
      {
        bRet = Controlbox.IsOnline();
      }
      else
      {
        bRet = Controlbox.IsAlive();
      }

      return bRet;
    }

    /// <summary>
    /// A class of 0 searches all bootloader classes, and the classification filter applies either
    /// way. Bootloader is refreshed after every search for CheckBLIsAlive.
    /// </summary>
    private EBootloaderClasses InitBootloader(EBootloaderClasses oLimitDetectedDeviceEnumClass, EDeviceClassifications oLimitDeviceClassDetection = EDeviceClassifications.ALL)
    {
      // return value of initializiation
      EBootloaderClasses retVal = 0;

      // search with given class parameter
      if (oLimitDetectedDeviceEnumClass != 0)
      {
        retVal = CBCommunicationObject.GetConnectedBootloader(oLimitDetectedDeviceEnumClass, oLimitDeviceClassDetection);
      }
      else
      {
        retVal = CBCommunicationObject.GetConnectedBootloader(oLimitDeviceClassDetection);
      }

      // get interface
      Bootloader = CBCommunicationObject.Bootloader;

      return retVal;
    }

    private bool CheckBLIsAlive()
    {
      // Uses the Bootloader stored by the last InitBootloader call.
      bool bRet = Bootloader.IsAlive();

      return bRet;
    }
    #endregion

    private SButtonImageAbstract ButtonList
    {
      // TOUCH_UI screens use the oButtonList_DMUIC images; every other family uses oButtonList.
      get { return (GetCurrentGUIState() == EnDeviceFamily.TOUCH_UI ? oButtonList_DMUIC : oButtonList); }
    }

    /// <summary>
    /// hold current CB Connection check state
    /// </summary>
    private EnThreadState CBConnectionCheckState
    {
      get
      {
        lock (_sync)
        {
          return oConnectionCheckThreadState;
        }
      }
      // Rules under _sync: while PERFORMING_TASK, only PERFORMING_TASK_FINISHED is accepted. While
      // a FLASHING, UPLOADING, DOWNLOADING or VERIFYING request is pending, only PERFORMING_TASK
      // is accepted. Otherwise any value is stored. For example, during flashing a DISCONNECTED
      // from IsCOMPortOpen is ignored.
      set
      {
        lock (_sync)
        {
          if (oConnectionCheckThreadState == EnThreadState.PERFORMING_TASK && value != EnThreadState.PERFORMING_TASK_FINISHED)
            return;

          if ((oConnectionCheckThreadState == EnThreadState.FLASHING_TASK || oConnectionCheckThreadState == EnThreadState.UPLOADING_TASK || oConnectionCheckThreadState == EnThreadState.DOWNLOADING_TASK || oConnectionCheckThreadState == EnThreadState.VERIFYING_TASK) && value != EnThreadState.PERFORMING_TASK)
            return;

          oConnectionCheckThreadState = value;
        }
      }
    }

    /// <summary>
    /// Setting this to true ends BackgroundThread after its current pass, including that pass's
    /// sleep.
    /// </summary>
    private bool ThreadShouldStop
    {
      get { return bThreadShouldStop; }
      set { bThreadShouldStop = value; }
    }

    #region Properties
    /// <summary>
    /// lock GUI e.g. while overall loading data
    /// </summary>
    private bool IsGUILocked
    {
      // DoDevConCOMPortHandling uses this flag as a guard against running twice at once.
      get { return bIsGUILocked; }
      set
      {
        bIsGUILocked = value;
      }
    }

    internal bool IsStandaloneApp
    {
      get { return bIsStandaloneApp; }
      set { bIsStandaloneApp = value; }
    }

    public string COMPort
    {
      get { return sComPort; }
      // Only a changed name runs UpdateGUICOMPortChange (close, reopen if it was open, menu
      // refresh); SetCOMPortGUIState runs on every assignment. The comparison is case-sensitive,
      // so "com3" to "COM3" counts as a change.
      set
      {
        if (sComPort != value)
        {
          sComPort = value;

          UpdateGUICOMPortChange(sComPort);
        }

        SetCOMPortGUIState();
      }
    }

    private bool IsCOMPortOpen
    {
      get { return bComPortIsOpen; }
      // Both branches clear the config revision and using-text labels. false also asks for
      // DISCONNECTED, which the state setter ignores during tasks, and true shows "COM port
      // opened". The labels are set directly, without the Invoke pattern of the ThreadSafe
      // helpers.
      set
      {
        bComPortIsOpen = value;

        if (bComPortIsOpen == false)
        {
          ToolStripStatusLabelConfigRev.Text = "";
          ToolStripStatusLabelUsingText.Text = "";

          CBConnectionCheckState = EnThreadState.DISCONNECTED;
        }
        else
        {
          ToolStripStatusLabelControlbox.Text = "COM port opened";
          ToolStripStatusLabelConfigRev.Text = "";
          ToolStripStatusLabelUsingText.Text = "";
        }
      }
    }
    #endregion
  }
}
