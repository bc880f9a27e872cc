using System;
using System.Collections;
using System.ComponentModel;

namespace GarroVik.Communication.DAQ.XCP {
    /// <summary>
    /// XCP DAQ ODT entry.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct StructXCPDAQODTEntryData : IComparable,  IComparer {

        /// <summary>
        /// DAQ list for entry.
        /// </summary>
        public int DAQList;
        /// <summary>
        /// ODT list fro entry
        /// </summary>
        public int ODTList;	
        /// <summary>
        /// ODT entry
        /// </summary>
        public int ODTEntry;
        /// <summary>
        /// DAQ event PID
        /// </summary>
        public int AbsolutePID {
            // The PID depends only on FirstPID and the ODT index, not on DAQList or ODTEntry. For
            // example, FirstPID 4 and ODTList 2 give PID 6, so all entries of one ODT share a PID.
            get {
                return FirstPID + ODTList;
            }
        }

		/// <summary>
		/// Address of entry.
		/// </summary>
		public int BaseAddress ;

		/// <summary>
		/// Size of entry.
		/// </summary>
		public int Size ;

		/// <summary>
		/// Offset of entry.
		/// </summary>
		public int ODTEntryOffset ;

        /// <summary>
        /// First DAQ event PID
        /// </summary>
        public int FirstPID;

        /// <summary>
        /// Compare with other instance.
        /// </summary>
        /// <param name="x">left operand</param>
        /// <param name="y">right operand</param>
        /// <returns>-1 for less, 0 for equal, 1 for greater</returns>
        public int Compare(Object x, Object y) {
            // Both arguments are unboxed without a type check, so anything that is not a boxed
            // StructXCPDAQODTEntryData throws InvalidCastException. A null argument throws
            // NullReferenceException.
            var left = (StructXCPDAQODTEntryData)x;
             var right = (StructXCPDAQODTEntryData)y;
            int result = 0;

            // Entries are ordered by BaseAddress first. Size only breaks ties, so 0x100/4 sorts
            // before 0x100/8, and both sort before 0x104/1.
            if (left.BaseAddress > right.BaseAddress) {
                result = 1;
            }
            else if (left.BaseAddress < right.BaseAddress) {
                result = -1;
            }
            else if (left.Size > right.Size) {
                result = 1;
            }
            else if (left.Size < right.Size) {
                result = -1;
            }
            else {
                result = 0;
            }

			return result;

		}
        /// <summary>
        /// Compare this instance to another.
        /// </summary>
        /// <param name="obj">Other instance</param>
        /// <returns>0 if equal</returns>
        public int CompareTo(Object obj) {
            // This boxes a copy of this struct and reuses Compare, so CompareTo and the IComparer
            // ordering always agree.
            return Compare(this,obj);
        }
    }
}
