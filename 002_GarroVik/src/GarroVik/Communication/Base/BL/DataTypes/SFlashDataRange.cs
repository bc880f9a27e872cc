using System.ComponentModel;

#pragma warning disable IDE0074 // Use compound assignment
namespace GarroVik.Communication.Base.BL.DataTypes {
    /// <summary>
    /// Data container with flash area specification
    /// </summary>
    /// <remarks>
    /// Given is a memory range from inclusive start address to inclusive end address.
    /// Meaning that a start address of 0x500000 and end address of 0x57FFFF describes a memory range from 0x500000 up to 0x57FFFF.
    /// Thus the content at address 0x57FFFF is also read or written.
    /// </remarks>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SFlashDataRange {
        #region Properties
        /// <summary>
        /// The size is kept in step with both addresses so that Size stays a plain read.
        /// </summary>
        private int intStartAddress;
        private int intEndAddress;
        private int intSize;
        /// <summary>
        /// Start flash address to inclusive read or write.
        /// </summary>
        public int StartAddress {
            get => intStartAddress;
            set {
                intStartAddress = value;
                // Inclusive range, so start 0x500000 and end 0x57FFFF give 0x80000 bytes; setting
                // start before end yields a transient size until end is set.
                intSize = intEndAddress - intStartAddress + 1;
            }
        }
        /// <summary>
        /// End flash address to inclusive read or write.
        /// </summary>
        public int EndAddress {
            get => intEndAddress;
            set {
                intEndAddress = value;
                intSize = intEndAddress - intStartAddress + 1;
            }
        }
        /// <summary>
        /// Number of bytes to read or write.
        /// </summary>
        public int Size {
            get => intSize;
        }
        #endregion

        /// <summary>
        /// Constructor to set start and end address
        /// </summary>
        /// <param name="iStartAddress">Start flash address to write.</param>
        /// <param name="iEndAddress">End flash address to inclusive read or write.</param>
        public SFlashDataRange(int iStartAddress, int iEndAddress) {
            intStartAddress = iStartAddress;
            intEndAddress = iEndAddress;
            // Both ends count, hence the plus one; equal start and end give a size of one byte.
            intSize = intEndAddress - intStartAddress + 1;
        }
        /// <summary>
        /// Constructor to set start address and number of bytes.
        /// </summary>
        /// <param name="iStartAddress">Start flash address to write.</param>
        /// <param name="iSize">Number of bytes to read or write.</param>
        public SFlashDataRange(int iStartAddress, uint iSize) {
            intStartAddress = iStartAddress;
            // A size above int.MaxValue wraps to a negative size here.
            intSize = (int)iSize;
            // Size zero gives an end one below the start, and a size of one gives end equal to
            // start.
            intEndAddress = (intStartAddress + intSize - 1);
        }
    }
}
#pragma warning restore IDE0074 // Use compound assignment
