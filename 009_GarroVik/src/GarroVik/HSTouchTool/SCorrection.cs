/*
 * Holds three correction tables with fixed default contents: a flat array of 13 bytes, a 3 by 13
 * byte grid, and a list of two byte pairs. Each getter returns the stored instance itself, so
 * edits made through it change this object. Each setter replaces the reference without copying or
 * checking it, so null can be stored.
 */
using System;

using System.Windows.Forms;
using System.Collections.Generic;
using GarroVik.Communication.UART.CB;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.UART;
using GarroVik.Tools;
using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;

namespace GarroVik.HSTouchTool
{
    public class SCorrection
    {
        byte[] _bCorrectionTable = new byte[] { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13 };
        public byte[] Correction01
        {
            get { return _bCorrectionTable; }
            set { _bCorrectionTable = value; }
        }

        /// <summary>
        /// This is a rectangular array indexed as [row, column], with rows 0 to 2 and columns 0 to
        /// 12.
        /// </summary>
        byte[,] bCorrection0 = new byte[,] { { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13 }, { 101, 102, 103, 104, 105, 106, 107, 108, 109, 110, 111, 112, 113 }, { 201, 202, 203, 204, 205, 206, 207, 208, 209, 210, 211, 212, 213 } };
        public byte[,] Correction0
        {
            get { return bCorrection0; }
            set { bCorrection0 = value; }
        }
        List<Tuple<byte, byte>> _lstCorrection0 = new List<Tuple<byte, byte>>() { new Tuple<byte, byte>(0x01, 0x02), new Tuple<byte, byte>(0x0B, 0x16) };
        public List<Tuple<byte, byte>> Corr0
        {
            get { return _lstCorrection0; }
            set { _lstCorrection0 = value; }
        }
    }
}
