using GarroVik.Communication.VirtualHandset.LogicLink;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace GarroVik.Communication.VirtualHandset
{
    public class HandsetSimulator
    {
        public enum EHSSimCmd
        {
            UP = 1,
            DOWN = 2,
            PAUSE = 3,
            RESET = 4,
        }
        private string sComPort;

        /// <summary>   Parses the given input string into a list of commands. </summary>
        /// <param name="sInputString"> Input string in form of "cmd,seconds", e.g. "up1,down2,reset,pause3". </param>
        /// <param name="liCmds">       [out] A list of Ctrl commands and duration in seconds. </param>
        /// <returns>   True if it succeeds, false if it fails. </returns>
        public static bool TryParseStringInput(string sInputString, ref List<Tuple<EHSSimCmd, int>> liCmds)
        {
            // Splitting never yields an empty array, so this length check cannot fail; an empty
            // input gives one empty token, which fails the enum parse below.
            string[] asCommands = sInputString.Split(',');
            liCmds = new List<Tuple<EHSSimCmd, int>>();
            if (asCommands.Length < 1)
            {
                return false;
            }
            foreach (var cmd in asCommands)
            {
                // Removing every digit leaves the command name, so "down2" becomes "down". Digits
                // anywhere in the token are removed, not only trailing ones.
                string sterCmd = Regex.Replace(cmd, "[0-9]*", string.Empty).ToLower();
                // -1 marks a command given without seconds, such as "reset"; it is stored as the
                // duration as is.
                int iSec = -1;
                // The seconds are whatever follows the name's length, so "up15" gives 15, while a
                // token with digits before the name fails here.
                if ((cmd.Length != sterCmd.Length)
                    && !int.TryParse(cmd.Remove(0, sterCmd.Length), out iSec))
                {
                    return false;
                }
                // Case is ignored, and a numeric name such as "1" is removed entirely by the regex
                // above, so only names like "up" or "pause" can match.
                if (!Enum.TryParse(sterCmd, true, out EHSSimCmd dir))
                {
                    return false;
                }
                liCmds.Add(new Tuple<EHSSimCmd, int>(dir, iSec));
            }
            return true;
        }

        public HandsetSimulator(string sComPort)
        {
            this.sComPort = sComPort;
        }

        /// <summary>   Executes the given command list. </summary>
        /// <param name="liCommands">   The command list to execute. Please create the list e.g. using
        /// HandsetSimulator.TryParseStringInput. </param>
        /// <returns>   True if it succeeds, false if it fails. </returns>
        public bool ExecuteList(List<Tuple<EHSSimCmd, int>> liCommands)
        {
            LOGIClinkVirtualHandset oLOGIClink = new LOGIClinkVirtualHandset();
            if (oLOGIClink.Connect(sComPort).IsError)
            {
                return false;
            }
            foreach (var cmd in liCommands)
            {
                // A zero or negative duration still runs the body once, because the check is at
                // the end of the loop.
                var tEndTime = DateTime.Now.AddSeconds(cmd.Item2);
                do
                {
                    // UP, DOWN and RESET are re-sent every 20 ms while the duration lasts, so
                    // "up2" sends about 100 commands. PAUSE only waits, in 200 ms steps, so it can
                    // overrun its end by up to 200 ms.
                    switch (cmd.Item1)
                    {
                        case EHSSimCmd.UP:
                            oLOGIClink.SendMoveUpCmd();
                            System.Threading.Thread.Sleep(20);
                            break;
                        case EHSSimCmd.DOWN:
                            oLOGIClink.SendMoveDownCmd();
                            System.Threading.Thread.Sleep(20);
                            break;
                        case EHSSimCmd.PAUSE:
                            System.Threading.Thread.Sleep(200);
                            break;
                        case EHSSimCmd.RESET:
                            oLOGIClink.SendS0();
                            System.Threading.Thread.Sleep(20);
                            break;
                    }
                } while (tEndTime > DateTime.Now);
            }
            // Disconnect is reached only when no exception escapes the loop; the results of the
            // send calls are ignored.
            oLOGIClink.Disconnect();
            return true;
        }
    }
}
