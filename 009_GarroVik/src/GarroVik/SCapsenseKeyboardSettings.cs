/*
 * Holds one set of capacitive keyboard tuning values and flattens them into a 22-byte stream.
 * Values arrive through the public fields or the full constructor, and GetByteStream writes them
 * in a fixed order, so each field's byte offset depends on its place in that list; reordering or
 * retyping a field shifts every later offset.
 */
using System;

using GarroVik.Tools;
using GarroVik.ObjectData;

namespace GarroVik
{
    namespace HSTouchTool
    {
        public class SCapsenseKeyboardSettings
        {
            /// <summary>
            /// Written as its byte value at offset 20, so NO_CHANGE, NO_TOUCH and MAX_TOUCH go out
            /// as 0, 1 and 2.
            /// </summary>
            public enum ENoiseStrategy : byte
            {
                NO_CHANGE = 0,
                NO_TOUCH = 1,
                MAX_TOUCH = 2
            }

            /// <summary>
            /// This and the next seven byte fields fill offsets 0 to 7 in declaration order.
            /// </summary>
            public byte AboveThresholdHistoryLength;
            public byte MinAboveThresholdHistoryBitCnt;
            public byte AboveThresholdHystHistoryLength;
            public byte MinAboveThresholdHystBitCnt;
            public byte RealStateHistoryLength;
            public byte MinRealStateBitCnt;
            public byte ReportHistoryLength;
            public byte MinReportMaskCnt;
            /// <summary>
            /// These two flags go out at offsets 8 and 9 as 1 for true and 0 for false.
            /// </summary>
            public bool EmptyAllCapSenseBuffersAfterRelease;
            public bool ApplyCorrectionOnlyAboveNoiseThreshold;
            /// <summary>
            /// Offsets 10 and 11, then the two drive flags at 12 and 13 as 1 or 0, and the two
            /// tolerance bytes at 14 and 15.
            /// </summary>
            public byte LockStartCollectingCycle;
            public byte LockCollectingDurationCycle;
            public bool DriveBeforeLockSampling;
            public bool DriveDuringLockSampling;
            public byte DriveEvenIfAdditionalTolerance;
            public byte DriveEvenIfMissingTolerance;
            /// <summary>
            /// The only multi-byte field, written via BitConverter as four bytes at offsets 16 to
            /// 19 in host byte order, so 300 appears as 2C 01 00 00 on a little-endian machine.
            /// </summary>
            public UInt32 NoiseLevelThreshold;
            public ENoiseStrategy StrategyWhenNoiseAboveThreshold;
            /// <summary>
            /// Last byte of the stream, at offset 21, as 1 or 0.
            /// </summary>
            public bool ApplyCorrectionFactorWhenHeavyNoise;


            /// <summary>
            /// Leaves every field at zero, false or NO_CHANGE, which serializes as 22 zero bytes.
            /// </summary>
            public SCapsenseKeyboardSettings() { }

            /// <summary>
            /// Copies each argument into its field with no range checks, taking them in the same
            /// order the stream uses.
            /// </summary>
            public SCapsenseKeyboardSettings(byte aboveThresholdHistoryLength,
                byte minAboveThresholdHistoryBitCnt,
                byte aboveThresholdHystHistoryLength,
                byte minAboveThresholdHystBitCnt,
                byte realStateHistoryLength,
                byte minRealStateBitCnt,
                byte reportHistoryLength,
                byte minReportMaskCnt,
                bool emptyAllCapSenseBuffersAfterRelease,
                bool applyCorrectionOnlyAboveNoiseThreshold,
                byte lockStartCollectingCycle,
                byte lockCollectingDurationCycle,
                bool driveBeforeLockSampling,
                bool driveDuringLockSampling,
                byte driveEvenIfAdditionalTolerance,
                byte driveEvenIfMissingTolerance,
                UInt32 noiseLevelThreshold,
                ENoiseStrategy strategyWhenNoiseAboveThreshold,
                bool applyCorrectionFactorWhenHeavyNoise)
            {
                AboveThresholdHistoryLength = aboveThresholdHistoryLength;
                MinAboveThresholdHistoryBitCnt = minAboveThresholdHistoryBitCnt;
                AboveThresholdHystHistoryLength = aboveThresholdHystHistoryLength;
                MinAboveThresholdHystBitCnt = minAboveThresholdHystBitCnt;
                RealStateHistoryLength = realStateHistoryLength;
                MinRealStateBitCnt = minRealStateBitCnt;
                ReportHistoryLength = reportHistoryLength;
                MinReportMaskCnt = minReportMaskCnt;
                EmptyAllCapSenseBuffersAfterRelease = emptyAllCapSenseBuffersAfterRelease;
                ApplyCorrectionOnlyAboveNoiseThreshold = applyCorrectionOnlyAboveNoiseThreshold;
                LockStartCollectingCycle = lockStartCollectingCycle;
                LockCollectingDurationCycle = lockCollectingDurationCycle;
                DriveBeforeLockSampling = driveBeforeLockSampling;
                DriveDuringLockSampling = driveDuringLockSampling;
                DriveEvenIfAdditionalTolerance = driveEvenIfAdditionalTolerance;
                DriveEvenIfMissingTolerance = driveEvenIfMissingTolerance;
                NoiseLevelThreshold = noiseLevelThreshold;
                StrategyWhenNoiseAboveThreshold = strategyWhenNoiseAboveThreshold;
                ApplyCorrectionFactorWhenHeavyNoise = applyCorrectionFactorWhenHeavyNoise;
            }
            /// <summary>
            /// Builds a new array from the current field values on each call: 16 single bytes from
            /// the initializer, 4 bytes of NoiseLevelThreshold, then the strategy and the last
            /// flag.
            /// </summary>
            public byte[] GetByteStream()
            {
                System.Collections.Generic.List<byte> tersc = new System.Collections.Generic.List<byte>()
                {
                    AboveThresholdHistoryLength,
                    MinAboveThresholdHistoryBitCnt,
                    AboveThresholdHystHistoryLength,
                    MinAboveThresholdHystBitCnt,
                    RealStateHistoryLength,
                    MinRealStateBitCnt,
                    ReportHistoryLength,
                    MinReportMaskCnt,
                    Convert.ToByte(EmptyAllCapSenseBuffersAfterRelease),
                    Convert.ToByte(ApplyCorrectionOnlyAboveNoiseThreshold),
                    LockStartCollectingCycle,
                    LockCollectingDurationCycle,
                    Convert.ToByte(DriveBeforeLockSampling),
                    Convert.ToByte(DriveDuringLockSampling),
                    DriveEvenIfAdditionalTolerance,
                    DriveEvenIfMissingTolerance,
                };
                tersc.AddRange(BitConverter.GetBytes(NoiseLevelThreshold));
                tersc.Add((byte)StrategyWhenNoiseAboveThreshold);
                tersc.Add(Convert.ToByte(ApplyCorrectionFactorWhenHeavyNoise));
                return tersc.ToArray();
            }
        }
    }
}
