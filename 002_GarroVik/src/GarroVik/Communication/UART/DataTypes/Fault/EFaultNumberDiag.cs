/*
 * Numeric fault codes for diagnosis, each pinned to an explicit int so a raw code maps straight to
 * a name. Most codes are grouped by page. The high byte picks a category and, up to 0x3Bxx, also
 * the M or G index, while the low byte picks the sub-fault. From 0x3C00 on, several pages instead
 * number M and G entries one after another in the low byte. Three sentinels sit outside all pages:
 * NONE (-2), NOT_DEFINED (-1) and FLT_NONE (0xFFFF), and EditorBrowsable(Always) keeps the type
 * shown in editor completion lists.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Fault
{
    //! All Fault Numbers for Diagnosis
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFaultNumberDiag
    {
        //! Invalid fault number
        NONE = -2,
        //! Invalid fault number 
        //  Also faults will be returned from faultmemory as invalid faults if 
        //  the index loop is to short. 
        //  All invalid will be translated to NOT_DEFINED.
        //  This way it will be visible that the request loop for faultmemory errors is too short.
        NOT_DEFINED = -1,
        //! 0x0xxx Faults on Motor 1
        FLT_RELAY_STICKS_ON_M1 = 0x0000,
        /// <summary>
        /// Each M index owns one 0x100-wide page starting at (index - 1) * 0x100, and every page
        /// uses the same offsets +1 to +3 from its STICKS_ON member, in this order. Example: M5
        /// starts at 0x0400, so FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M5 is 0x0400 + 3 = 0x0403, and
        /// offsets 0x04 to 0xFF stay unused in every page.
        /// </summary>
        FLT_MOSFET_DEFECT_M1 = FLT_RELAY_STICKS_ON_M1 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M1 = FLT_RELAY_STICKS_ON_M1 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M1 = FLT_RELAY_STICKS_ON_M1 + 3,
        FLT_RELAY_STICKS_ON_M2 = 0x0100,
        FLT_MOSFET_DEFECT_M2 = FLT_RELAY_STICKS_ON_M2 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M2 = FLT_RELAY_STICKS_ON_M2 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M2 = FLT_RELAY_STICKS_ON_M2 + 3,
        FLT_RELAY_STICKS_ON_M3 = 0x0200,
        FLT_MOSFET_DEFECT_M3 = FLT_RELAY_STICKS_ON_M3 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M3 = FLT_RELAY_STICKS_ON_M3 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M3 = FLT_RELAY_STICKS_ON_M3 + 3,
        FLT_RELAY_STICKS_ON_M4 = 0x0300,
        FLT_MOSFET_DEFECT_M4 = FLT_RELAY_STICKS_ON_M4 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M4 = FLT_RELAY_STICKS_ON_M4 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M4 = FLT_RELAY_STICKS_ON_M4 + 3,
        FLT_RELAY_STICKS_ON_M5 = 0x0400,
        FLT_MOSFET_DEFECT_M5 = FLT_RELAY_STICKS_ON_M5 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M5 = FLT_RELAY_STICKS_ON_M5 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M5 = FLT_RELAY_STICKS_ON_M5 + 3,
        FLT_RELAY_STICKS_ON_M6 = 0x0500,
        FLT_MOSFET_DEFECT_M6 = FLT_RELAY_STICKS_ON_M6 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M6 = FLT_RELAY_STICKS_ON_M6 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M6 = FLT_RELAY_STICKS_ON_M6 + 3,
        FLT_RELAY_STICKS_ON_M7 = 0x0600,
        FLT_MOSFET_DEFECT_M7 = FLT_RELAY_STICKS_ON_M7 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M7 = FLT_RELAY_STICKS_ON_M7 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M7 = FLT_RELAY_STICKS_ON_M7 + 3,
        FLT_RELAY_STICKS_ON_M8 = 0x0700,
        FLT_MOSFET_DEFECT_M8 = FLT_RELAY_STICKS_ON_M8 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M8 = FLT_RELAY_STICKS_ON_M8 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M8 = FLT_RELAY_STICKS_ON_M8 + 3,
        FLT_RELAY_STICKS_ON_M9 = 0x0800,
        FLT_MOSFET_DEFECT_M9 = FLT_RELAY_STICKS_ON_M9 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M9 = FLT_RELAY_STICKS_ON_M9 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M9 = FLT_RELAY_STICKS_ON_M9 + 3,
        FLT_RELAY_STICKS_ON_M10 = 0x0900,
        FLT_MOSFET_DEFECT_M10 = FLT_RELAY_STICKS_ON_M10 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M10 = FLT_RELAY_STICKS_ON_M10 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M10 = FLT_RELAY_STICKS_ON_M10 + 3,
        FLT_RELAY_STICKS_ON_M11 = 0x0A00,
        FLT_MOSFET_DEFECT_M11 = FLT_RELAY_STICKS_ON_M11 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M11 = FLT_RELAY_STICKS_ON_M11 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M11 = FLT_RELAY_STICKS_ON_M11 + 3,
        /// <summary>
        /// M12 fills page 0x0B00, the last of twelve contiguous pages, and the next category begins
        /// at 0x0C00 with no spare page between them.
        /// </summary>
        FLT_RELAY_STICKS_ON_M12 = 0x0B00,
        FLT_MOSFET_DEFECT_M12 = FLT_RELAY_STICKS_ON_M12 + 1,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M12 = FLT_RELAY_STICKS_ON_M12 + 2,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M12 = FLT_RELAY_STICKS_ON_M12 + 3,
        /// <summary>
        /// The SC_CH family repeats the paging from base 0x0C00 with offsets +0 to +2. M n sits at
        /// 0x0C00 + (n - 1) * 0x100, so M7 is 0x1200 and FLT_POTENTIAL_SC_CH_M7 is 0x1202.
        /// </summary>
        FLT_SC_CH_M1 = 0x0C00,
        FLT_IMP_TIMEOUT_M1 = FLT_SC_CH_M1 + 1,
        FLT_POTENTIAL_SC_CH_M1 = FLT_SC_CH_M1 + 2,
        FLT_SC_CH_M2 = 0x0D00,
        FLT_IMP_TIMEOUT_M2 = FLT_SC_CH_M2 + 1,
        FLT_POTENTIAL_SC_CH_M2 = FLT_SC_CH_M2 + 2,
        FLT_SC_CH_M3 = 0x0E00,
        FLT_IMP_TIMEOUT_M3 = FLT_SC_CH_M3 + 1,
        FLT_POTENTIAL_SC_CH_M3 = FLT_SC_CH_M3 + 2,
        FLT_SC_CH_M4 = 0x0F00,
        FLT_IMP_TIMEOUT_M4 = FLT_SC_CH_M4 + 1,
        FLT_POTENTIAL_SC_CH_M4 = FLT_SC_CH_M4 + 2,
        FLT_SC_CH_M5 = 0x1000,
        FLT_IMP_TIMEOUT_M5 = FLT_SC_CH_M5 + 1,
        FLT_POTENTIAL_SC_CH_M5 = FLT_SC_CH_M5 + 2,
        FLT_SC_CH_M6 = 0x1100,
        FLT_IMP_TIMEOUT_M6 = FLT_SC_CH_M6 + 1,
        FLT_POTENTIAL_SC_CH_M6 = FLT_SC_CH_M6 + 2,
        FLT_SC_CH_M7 = 0x1200,
        FLT_IMP_TIMEOUT_M7 = FLT_SC_CH_M7 + 1,
        FLT_POTENTIAL_SC_CH_M7 = FLT_SC_CH_M7 + 2,
        FLT_SC_CH_M8 = 0x1300,
        FLT_IMP_TIMEOUT_M8 = FLT_SC_CH_M8 + 1,
        FLT_POTENTIAL_SC_CH_M8 = FLT_SC_CH_M8 + 2,
        FLT_SC_CH_M9 = 0x1400,
        FLT_IMP_TIMEOUT_M9 = FLT_SC_CH_M9 + 1,
        FLT_POTENTIAL_SC_CH_M9 = FLT_SC_CH_M9 + 2,
        FLT_SC_CH_M10 = 0x1500,
        FLT_IMP_TIMEOUT_M10 = FLT_SC_CH_M10 + 1,
        FLT_POTENTIAL_SC_CH_M10 = FLT_SC_CH_M10 + 2,
        FLT_SC_CH_M11 = 0x1600,
        FLT_IMP_TIMEOUT_M11 = FLT_SC_CH_M11 + 1,
        FLT_POTENTIAL_SC_CH_M11 = FLT_SC_CH_M11 + 2,
        FLT_SC_CH_M12 = 0x1700,
        FLT_IMP_TIMEOUT_M12 = FLT_SC_CH_M12 + 1,
        FLT_POTENTIAL_SC_CH_M12 = FLT_SC_CH_M12 + 2,
        
        /// <summary>
        /// One code per page with low byte 0: M n is 0x1800 + (n - 1) * 0x100, so M10 is 0x1800 +
        /// 0x900 = 0x2100.
        /// </summary>
        FLT_OVERCURRENT_M1 = 0x1800,
        FLT_OVERCURRENT_M2 = 0x1900,
        FLT_OVERCURRENT_M3 = 0x1A00,
        FLT_OVERCURRENT_M4 = 0x1B00,
        FLT_OVERCURRENT_M5 = 0x1C00,
        FLT_OVERCURRENT_M6 = 0x1D00,
        FLT_OVERCURRENT_M7 = 0x1E00,
        FLT_OVERCURRENT_M8 = 0x1F00,
        FLT_OVERCURRENT_M9 = 0x2000,
        FLT_OVERCURRENT_M10 = 0x2100,
        FLT_OVERCURRENT_M11 = 0x2200,
        FLT_OVERCURRENT_M12 = 0x2300,

        /// <summary>
        /// Same one-per-page layout based at 0x2400, so M12 lands on 0x2F00 and the G codes start
        /// at 0x3000.
        /// </summary>
        FLT_NC_M1 = 0x2400,
        FLT_NC_M2 = 0x2500,
        FLT_NC_M3 = 0x2600,
        FLT_NC_M4 = 0x2700,
        FLT_NC_M5 = 0x2800,
        FLT_NC_M6 = 0x2900,
        FLT_NC_M7 = 0x2A00,
        FLT_NC_M8 = 0x2B00,
        FLT_NC_M9 = 0x2C00,
        FLT_NC_M10 = 0x2D00,
        FLT_NC_M11 = 0x2E00,
        FLT_NC_M12 = 0x2F00,

        /// <summary>
        /// Only G1 to G7 are paged here, at 0x3000 + (n - 1) * 0x100. G8 to G12 sit at 0x3E01 to
        /// 0x3E05, so no single formula yields every G overcurrent code.
        /// </summary>
        FLT_OVERCURRENT_G1 = 0x3000,
        FLT_OVERCURRENT_G2 = 0x3100,
        FLT_OVERCURRENT_G3 = 0x3200,
        FLT_OVERCURRENT_G4 = 0x3300,
        FLT_OVERCURRENT_G5 = 0x3400,
        FLT_OVERCURRENT_G6 = 0x3500,
        FLT_OVERCURRENT_G7 = 0x3600,

        /// <summary>
        /// Only G1 to G5 are paged here, 0x3700 to 0x3B00; G6 to G12 are numbered 0x8000 to 0x8006
        /// further down.
        /// </summary>
        FLT_SYNC_G1 = 0x3700,
        FLT_SYNC_G2 = 0x3800,
        FLT_SYNC_G3 = 0x3900,
        FLT_SYNC_G4 = 0x3A00,
        FLT_SYNC_G5 = 0x3B00,

        /// <summary>
        /// From here the index moves into the low byte: M n is 0x3C00 + (n - 1), so M10 is 0x3C09.
        /// The G, AN and SFTYSWITCH runs below continue in the same 0x3C page without gaps up to
        /// 0x3C1E.
        /// </summary>
        FLT_ISP_CUTOFF_M1 = 0x3C00,
        FLT_ISP_CUTOFF_M2 = 0x3C01,
        FLT_ISP_CUTOFF_M3 = 0x3C02,
        FLT_ISP_CUTOFF_M4 = 0x3C03,
        FLT_ISP_CUTOFF_M5 = 0x3C04,
        FLT_ISP_CUTOFF_M6 = 0x3C05,
        FLT_ISP_CUTOFF_M7 = 0x3C06,
        FLT_ISP_CUTOFF_M8 = 0x3C07,
        FLT_ISP_CUTOFF_M9 = 0x3C08,
        FLT_ISP_CUTOFF_M10 = 0x3C09,
        FLT_ISP_CUTOFF_M11 = 0x3C0A,
        FLT_ISP_CUTOFF_M12 = 0x3C0B,

        /// <summary>
        /// G numbering resumes right after M12: G n is 0x3C0C + (n - 1), so G3 is 0x3C0E and G12 is
        /// 0x3C17.
        /// </summary>
        FLT_ISP_CUTOFF_G1 = 0x3C0C,
        FLT_ISP_CUTOFF_G2 = 0x3C0D,
        FLT_ISP_CUTOFF_G3 = 0x3C0E,
        FLT_ISP_CUTOFF_G4 = 0x3C0F,
        FLT_ISP_CUTOFF_G5 = 0x3C10,
        FLT_ISP_CUTOFF_G6 = 0x3C11,
        FLT_ISP_CUTOFF_G7 = 0x3C12,
        FLT_ISP_CUTOFF_G8 = 0x3C13,
        FLT_ISP_CUTOFF_G9 = 0x3C14,
        FLT_ISP_CUTOFF_G10 = 0x3C15,
        FLT_ISP_CUTOFF_G11 = 0x3C16,
        FLT_ISP_CUTOFF_G12 = 0x3C17,
        
        /// <summary>
        /// These two follow G12 directly.
        /// </summary>
        FLT_ISP_CUTOFF_LCDATA_AN1 = 0x3C18,
        FLT_ISP_CUTOFF_LCDATA_AN2 = 0x3C19,
        
        /// <summary>
        /// M n here is 0x3C1A + (n - 1) for every entry except M6.
        /// </summary>
        FLT_SFTYSWITCH_LOWER_M1  = 0x3C1A,
        FLT_SFTYSWITCH_LOWER_M2  = 0x3C1B,
        FLT_SFTYSWITCH_LOWER_M3  = 0x3C1C,
        FLT_SFTYSWITCH_LOWER_M4  = 0x3C1D,
        FLT_SFTYSWITCH_LOWER_M5  = 0x3C1E,
        /// <summary>
        /// As a result 0x3C1F, the slot M6 would take in sequence, belongs to no member, and the
        /// run resumes with M7 at 0x3C20.
        /// </summary>
        FLT_SFTYSWITCH_LOWER_M6  = 0x0C1F,	// special case: has to be defined like this, cause 0x3C1F was the faultnumber of FLT_SAFETY_SECTOR_ERROR in firmware. To solve conflict the Fault number of FLT_SAFETY_SECTOR_ERROR was changed to its current value though.
        FLT_SFTYSWITCH_LOWER_M7  = 0x3C20,
        FLT_SFTYSWITCH_LOWER_M8  = 0x3C21,
        FLT_SFTYSWITCH_LOWER_M9  = 0x3C22,
        FLT_SFTYSWITCH_LOWER_M10 = 0x3C23,
        FLT_SFTYSWITCH_LOWER_M11 = 0x3C24,
        FLT_SFTYSWITCH_LOWER_M12 = 0x3C25,

        /// <summary>
        /// Low-byte numbering in its own page: M n is 0x3D00 + (n - 1), so M12 is 0x3D0B.
        /// </summary>
        FLT_RESDET_M1  = 0x3D00,
        FLT_RESDET_M2  = 0x3D01,
        FLT_RESDET_M3  = 0x3D02,
        FLT_RESDET_M4  = 0x3D03,
        FLT_RESDET_M5  = 0x3D04,
        FLT_RESDET_M6  = 0x3D05,
        FLT_RESDET_M7  = 0x3D06,
        FLT_RESDET_M8  = 0x3D07,
        FLT_RESDET_M9  = 0x3D08,
        FLT_RESDET_M10 = 0x3D09,
        FLT_RESDET_M11 = 0x3D0A,
        FLT_RESDET_M12 = 0x3D0B,

        /// <summary>
        /// Page 0x3E holds mixed codes numbered one after another from 0x3E00: this one, G8 to G12
        /// overcurrent and then FLT_MOTMGMT_POCTL.
        /// </summary>
        FLT_TOTCURRENT_CUTOFF = 0x3E00,

        /// <summary>
        /// These complete the paged G1 to G7 overcurrent codes: G n is 0x3E00 + (n - 7), so G8 is
        /// 0x3E01 and G12 is 0x3E05.
        /// </summary>
        FLT_OVERCURRENT_G8 = 0x3E01,
        FLT_OVERCURRENT_G9 = 0x3E02,
        FLT_OVERCURRENT_G10 = 0x3E03,
        FLT_OVERCURRENT_G11 = 0x3E04,
        FLT_OVERCURRENT_G12 = 0x3E05,
        
        FLT_MOTMGMT_POCTL   = 0x3E06,
        /// <summary>
        /// FLT_SQUEEZELINE opens page 0x3F, and the next code takes 0x3F01.
        /// </summary>
        FLT_SQUEEZELINE     = 0x3F00,
        FLT_DEVICE_NC_LOGIC_CONNECTOR_DATA = 0x3F01,
        
        // General access controller faults
        FLT_AUTHENTICATION = 0x4000,
        /// <summary>
        /// Like FLT_AUTHENTICATION, each of these general codes takes a whole page with low byte 0,
        /// stepping 0x100 at a time.
        /// </summary>
        FLT_OCSC_DRIVING_ANY = 0x4100,
        FLT_VOLTAGE_TOO_LOW = 0x4200,
        FLT_SELV = 0x4300,
        FLT_BATTERY_LOW = 0x4400,
        FLT_BATTERY_NC = 0x4500,
        /// <summary>
        /// G n is 0x4600 + (n - 1), so G12 is 0x460B.
        /// </summary>
        FLT_ACTUATOR_CONFIG_CHANGED_G1 = 0x4600,
        FLT_ACTUATOR_CONFIG_CHANGED_G2 = 0x4601,
        FLT_ACTUATOR_CONFIG_CHANGED_G3 = 0x4602,
        FLT_ACTUATOR_CONFIG_CHANGED_G4 = 0x4603,
        FLT_ACTUATOR_CONFIG_CHANGED_G5 = 0x4604,
        FLT_ACTUATOR_CONFIG_CHANGED_G6 = 0x4605,
        FLT_ACTUATOR_CONFIG_CHANGED_G7 = 0x4606,
        FLT_ACTUATOR_CONFIG_CHANGED_G8 = 0x4607,
        FLT_ACTUATOR_CONFIG_CHANGED_G9 = 0x4608,
        FLT_ACTUATOR_CONFIG_CHANGED_G10 = 0x4609,
        FLT_ACTUATOR_CONFIG_CHANGED_G11 = 0x460A,
        FLT_ACTUATOR_CONFIG_CHANGED_G12 = 0x460B,
        
        /// <summary>
        /// No member holds 0x460C, so this code sits one past the gap.
        /// </summary>
        FLT_ACTUATOR_CONFIG_INVALID     = 0x460D,
        
        /// <summary>
        /// Page 0x47 uses the same order and the same low bytes as the cutoff codes in page 0x3C: M
        /// n at 0x4700 + (n - 1), G n at 0x470C + (n - 1), then AN1 and AN2 at 0x4718 and 0x4719.
        /// So a G3 entry has low byte 0x0E in both pages, 0x3C0E and 0x470E.
        /// </summary>
        FLT_ISP_CONFIG_M1   = 0x4700,
        FLT_ISP_CONFIG_M2   = 0x4701,
        FLT_ISP_CONFIG_M3   = 0x4702,
        FLT_ISP_CONFIG_M4   = 0x4703,
        FLT_ISP_CONFIG_M5   = 0x4704,
        FLT_ISP_CONFIG_M6   = 0x4705,
        FLT_ISP_CONFIG_M7   = 0x4706,
        FLT_ISP_CONFIG_M8   = 0x4707,
        FLT_ISP_CONFIG_M9   = 0x4708,
        FLT_ISP_CONFIG_M10  = 0x4709,
        FLT_ISP_CONFIG_M11  = 0x470A,
        FLT_ISP_CONFIG_M12  = 0x470B,

        FLT_ISP_CONFIG_G1   = 0x470C,
        FLT_ISP_CONFIG_G2   = 0x470D,
        FLT_ISP_CONFIG_G3   = 0x470E,
        FLT_ISP_CONFIG_G4   = 0x470F,
        FLT_ISP_CONFIG_G5   = 0x4710,
        FLT_ISP_CONFIG_G6   = 0x4711,
        FLT_ISP_CONFIG_G7   = 0x4712,
        FLT_ISP_CONFIG_G8   = 0x4713,
        FLT_ISP_CONFIG_G9   = 0x4714,
        FLT_ISP_CONFIG_G10  = 0x4715,
        FLT_ISP_CONFIG_G11  = 0x4716,
        FLT_ISP_CONFIG_G12  = 0x4717,

        FLT_ISP_CONFIG_LCDATA_AN1 = 0x4718,
        FLT_ISP_CONFIG_LCDATA_AN2 = 0x4719,

        /// <summary>
        /// The match with page 0x3C ends here: low bytes 0x1A to 0x1D are the four GYRO codes,
        /// while in page 0x3C they are SFTYSWITCH_LOWER M1 to M4.
        /// </summary>
        FLT_ISP_CONFIG_GYRO_COM_  = 0x471A,
        FLT_ISP_CONFIG_GYRO_ID    = 0x471B,
        FLT_ISP_CONFIG_GYRO_ST    = 0x471C,
        FLT_ISP_CONFIG_GYRO_CALIB = 0x471D,
        
        /// <summary>
        /// G n is 0x4800 + (n - 1), and the FLT_RST_SWITCH run below repeats this layout one page
        /// up, at 0x4900.
        /// </summary>
        FLT_RST_SWITCH_OR_POS_G1  = 0x4800,
        FLT_RST_SWITCH_OR_POS_G2  = 0x4801,
        FLT_RST_SWITCH_OR_POS_G3  = 0x4802,
        FLT_RST_SWITCH_OR_POS_G4  = 0x4803,
        FLT_RST_SWITCH_OR_POS_G5  = 0x4804,
        FLT_RST_SWITCH_OR_POS_G6  = 0x4805,
        FLT_RST_SWITCH_OR_POS_G7  = 0x4806,
        FLT_RST_SWITCH_OR_POS_G8  = 0x4807,
        FLT_RST_SWITCH_OR_POS_G9  = 0x4808,
        FLT_RST_SWITCH_OR_POS_G10 = 0x4809,
        FLT_RST_SWITCH_OR_POS_G11 = 0x480A,
        FLT_RST_SWITCH_OR_POS_G12 = 0x480B,

        FLT_RST_SWITCH_G1  = 0x4900,
        FLT_RST_SWITCH_G2  = 0x4901,
        FLT_RST_SWITCH_G3  = 0x4902,
        FLT_RST_SWITCH_G4  = 0x4903,
        FLT_RST_SWITCH_G5  = 0x4904,
        FLT_RST_SWITCH_G6  = 0x4905,
        FLT_RST_SWITCH_G7  = 0x4906,
        FLT_RST_SWITCH_G8  = 0x4907,
        FLT_RST_SWITCH_G9  = 0x4908,
        FLT_RST_SWITCH_G10 = 0x4909,
        FLT_RST_SWITCH_G11 = 0x490A,
        FLT_RST_SWITCH_G12 = 0x490B,
        
        
        // Faults from physical diagnosis
        FLT_CRC_FLASH = 0x5100,
        /// <summary>
        /// Page 0x51 numbers these codes one after another from 0x5100 to 0x5110 with no gap.
        /// </summary>
        FLT_CRC_EEPROM = 0x5101,
        FLT_POWERFAIL_SAVEDATA_ERR = 0x5102,

        FLT_HWINIT = 0x5103,
        FLT_HANDSETDRV_HWINIT = 0x5104,
        FLT_IMPDETDRV_HWINIT = 0x5105,
        FLT_MOTDRV_HWINIT = 0x5106,

        FLT_WATCHDOG_RESET = 0x5107,
        FLT_TASK_LIFE_CONTROL_RESET = 0x5108,
        FLT_VCC_LOW = 0x5109,
        FLT_OSCILLATION_STOP = 0x510A,
        FLT_CHARGE_PUMP_VOLT = 0x510B,

        FLT_ASSERT = 0x510C,

        FLT_SAFETY_STOPPING_CHECK = 0x510D,
        FLT_SAFETY_DIRECTION_ERROR = 0x510E,
        FLT_SAFETY_SECTOR_ERROR = 0x510F,
        FLT_SAFETY_POSITION_ERROR = 0x5110,

        // Faults from motion management
        FLT_DEFECT_CB2 = 0x5A00,
        /// <summary>
        /// CB2 to CB4 each take a whole page, 0x5A00 to 0x5C00, while page 0x5D holds three
        /// consecutive codes, 0x5D00 to 0x5D02.
        /// </summary>
        FLT_DEFECT_CB3 = 0x5B00,
        FLT_DEFECT_CB4 = 0x5C00,
        FLT_TOO_MANY_SLAVES = 0x5D00,
        FLT_COMLOST = 0x5D01,
        FLT_CAS_PARAM_CHECK = 0x5D02,

        // Temperature faults
        FLT_OVERTEMP_MOSFET = 0x6400,
        /// <summary>
        /// Page 0x64 numbers these codes consecutively from 0x6400 to 0x6406.
        /// </summary>
        FLT_OVERTEMP_RECTIFIER = 0x6401,
        FLT_OVERTEMP_MOTOR = 0x6402,
        FLT_OVERTEMP_POWERSUPPLY = 0x6403,
        FLT_DUTYCYCLE = 0x6404,
        FLT_DUTYCYCLE_DRIVING= 0x6405,
        FLT_DUTYCYCLE_WELLNESS= 0x6406,

        // Faults developed by the PC and are not visible on handset, 0x8000...0xFFFD
        FLT_SYNC_G6 = 0x8000,
        /// <summary>
        /// These carry on the paged G1 to G5 sync codes: G n is 0x8000 + (n - 6), so G6 is 0x8000
        /// and G12 is 0x8006.
        /// </summary>
        FLT_SYNC_G7 = 0x8001,
        FLT_SYNC_G8 = 0x8002,
        FLT_SYNC_G9 = 0x8003,
        FLT_SYNC_G10 = 0x8004,
        FLT_SYNC_G11 = 0x8005,
        FLT_SYNC_G12 = 0x8006,

        /// <summary>
        /// Page 0x81 holds three back-to-back runs of twelve M codes: ENDSWTCH_LOWER at 0x8100 + (n
        /// - 1), ENDSWTCH_UPPER at 0x810C + (n - 1) and UNDERCURRENT at 0x8118 + (n - 1). Example:
        /// ENDSWTCH_UPPER_M4 is 0x810C + 3 = 0x810F.
        /// </summary>
        FLT_ENDSWTCH_LOWER_M1 = 0x8100,
        FLT_ENDSWTCH_LOWER_M2 = 0x8101,
        FLT_ENDSWTCH_LOWER_M3 = 0x8102,
        FLT_ENDSWTCH_LOWER_M4 = 0x8103,
        FLT_ENDSWTCH_LOWER_M5 = 0x8104,
        FLT_ENDSWTCH_LOWER_M6 = 0x8105,
        FLT_ENDSWTCH_LOWER_M7 = 0x8106,
        FLT_ENDSWTCH_LOWER_M8 = 0x8107,
        FLT_ENDSWTCH_LOWER_M9 = 0x8108,
        FLT_ENDSWTCH_LOWER_M10 = 0x8109,
        FLT_ENDSWTCH_LOWER_M11 = 0x810A,
        FLT_ENDSWTCH_LOWER_M12 = 0x810B,

        FLT_ENDSWTCH_UPPER_M1  = 0x810C,
        FLT_ENDSWTCH_UPPER_M2  = 0x810D,
        FLT_ENDSWTCH_UPPER_M3  = 0x810E,
        FLT_ENDSWTCH_UPPER_M4  = 0x810F,
        FLT_ENDSWTCH_UPPER_M5  = 0x8110,
        FLT_ENDSWTCH_UPPER_M6  = 0x8111,
        FLT_ENDSWTCH_UPPER_M7  = 0x8112,
        FLT_ENDSWTCH_UPPER_M8  = 0x8113,
        FLT_ENDSWTCH_UPPER_M9  = 0x8114,
        FLT_ENDSWTCH_UPPER_M10 = 0x8115,
        FLT_ENDSWTCH_UPPER_M11 = 0x8116,
        FLT_ENDSWTCH_UPPER_M12 = 0x8117,

        FLT_UNDERCURRENT_M1  = 0x8118,
        FLT_UNDERCURRENT_M2  = 0x8119,
        FLT_UNDERCURRENT_M3  = 0x811A,
        FLT_UNDERCURRENT_M4  = 0x811B,
        FLT_UNDERCURRENT_M5  = 0x811C,
        FLT_UNDERCURRENT_M6  = 0x811D,
        FLT_UNDERCURRENT_M7  = 0x811E,
        FLT_UNDERCURRENT_M8  = 0x811F,
        FLT_UNDERCURRENT_M9  = 0x8120,
        FLT_UNDERCURRENT_M10 = 0x8121,
        FLT_UNDERCURRENT_M11 = 0x8122,
        FLT_UNDERCURRENT_M12 = 0x8123,

        /// <summary>
        /// The enum is int-backed, so this is 65535, distinct from NONE (-2) and NOT_DEFINED (-1).
        /// A 16-bit 0xFFFF taken as unsigned maps here, while the same bits read as a signed short
        /// give -1, which is NOT_DEFINED.
        /// </summary>
        FLT_NONE = 0xFFFF
    }
}
