/*
 * Builds the driver object for a device type that detection has already found. InitControlbox
 * first zeroes both address arrays in the version info. It then switches on the EDevice value.
 * Each case logs what was found and wraps exactly one ControlBox subclass in a new list. Most
 * drivers are built on SerialPort alone, and a few also take the CAN device and bus type. All of
 * them get the version info through an object initializer. Named devices get dedicated classes.
 * Unknown families get generic or substitute drivers logged as warnings. None and unlisted values
 * get a plain ControlBox. The list is stored in ControlBoxes and returned.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.CAN.Accessory;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.Legacy;
using GarroVik.Communication.LIN;
using GarroVik.Communication.LIN.Accessory;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.UART.CB;
using de.lorrezo.LIN.Devices;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GarroVik.Communication
{
    public partial class Communication : GarroVik.Communication.Wrapper.Interfaces.IDeviceDetection
    {
        /// <summary>
        /// Maps the detected device type to exactly one driver object, carrying the version
        /// details, and stores the result in ControlBoxes. Every branch builds a one-element list,
        /// so callers may read element 0 without a count check. The field is replaced on every call
        /// and the same list reference is returned.
        /// </summary>
        internal List<ControlBox> InitControlbox(EDevice oDeviceType, StructVersionInfo SVersionInfo)
        {
            // The send and receive addresses are always overwritten with two zero bytes before any
            // driver receives the version info. Whatever addresses detection put in SVersionInfo
            // are discarded here.
            SVersionInfo.SendAddress = new byte[2];
            // Both address arrays are two bytes long for every device type, including the CAN and
            // LIN ones.
            SVersionInfo.ReceiveAddress = new byte[2];
            // Cases match by constant value alone, so their order has no effect on which driver is
            // picked. The compiler also rejects two cases with the same label, so each EDevice
            // value can reach at most one branch.
            switch (oDeviceType)
            {
                // EDevice.None logs nothing and yields a plain ControlBox without a serial port.
                // This is the same object type the default branch produces, so callers cannot tell
                // "nothing detected" from "unknown type" by the driver type alone.
                case EDevice.None:
                    {
                        // Assigning the field even for None means a driver list from an earlier
                        // call is no longer held by ControlBoxes after a call that found nothing.
                        ControlBoxes = new List<ControlBox>()
                            {new ControlBox()
                            {
                                // ControlboxVersionInfo is assigned by the object initializer,
                                // which runs after the constructor. No driver constructor can read
                                // the version info; only code that runs later can.
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        // C# switch sections may not fall through to the next label, so every case
                        // here ends in break before the shared return at the end.
                        break;
                    }
                // From here on, each named device type has its own driver class. Unless a case
                // passes more, its constructor receives only SerialPort.
                case EDevice.BasicS:
                    {
                        // The message is logged before the driver is constructed, so it is written
                        // even if the constructor throws and no list is stored.
                        ShowAndLogDebugMessage("BasicS detected.");
                        // Every driver built by this method receives the same SerialPort property
                        // of this Communication object, so the new driver works over the port this
                        // instance already holds.
                        ControlBoxes = new List<ControlBox>()
                        {new BasicS(SerialPort)
                        {
                            // At this point SVersionInfo already carries the two zeroed address
                            // arrays set at the top of the method, not the addresses found during
                            // detection.
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The enum value, the driver class and the log text all use the same name,
                // CBCRenlatix.
                case EDevice.CBCRenlatix:
                    {
                        ShowAndLogDebugMessage("CBCRenlatix detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new CBCRenlatix(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value FLEXComfort maps to class FlexComfort. The spelling differs in case,
                // which matters when searching from one name to the other.
                case EDevice.FLEXComfort:
                    {
                        ShowAndLogDebugMessage("FlexComfort detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new FlexComfort(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.CBCLAZBOY:
                    {
                        // One enum value covers both product names in the message. Both are driven
                        // by the same CBCLAZBOY class.
                        ShowAndLogDebugMessage("CBCLAZBOY/FlexLAZ detected.");
                        // Although one enum value covers two product names, only one driver object
                        // is created, not one per name.
                        ControlBoxes = new List<ControlBox>()
                        {new CBCLAZBOY(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value FLEXBasic maps to class FlexBasic, again with different casing.
                case EDevice.FLEXBasic:
                    {
                        ShowAndLogDebugMessage("FLEXBasic detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new FlexBasic(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.COMPACT_3:
                    {
                        // COMPACT_3 and COMPACTComfort share the CompactComfort driver.
                        ShowAndLogDebugMessage("COMPACT-3/COMPACTComfort detected.");
                        // COMPACT_3 maps to the Comfort driver and COMPACT_2 below maps to the
                        // Basic one. Exchanging the two classes would drive each box with the
                        // other's driver.
                        ControlBoxes = new List<ControlBox>()
                        {new CompactComfort(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.COMPACT_2:
                    {
                        // COMPACT_2 and COMPACTBasic share the CompactBasic driver.
                        ShowAndLogDebugMessage("COMPACT-2/COMPACTBasic detected.");
                        // The log text uses hyphens (COMPACT-2) where the enum uses an underscore,
                        // so log searches need the hyphenated form.
                        ControlBoxes = new List<ControlBox>()
                        {new CompactBasic(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.CBCKB:
                    {
                        // All CBC-KB variants named in the message map to the single CBCKB driver.
                        ShowAndLogDebugMessage("CBC-KB/CBC-KB-3, CBC-KB-xxx-SME, CBC-KB-3-KI detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new CBCKB(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value SMART_2 maps to class SMART2, without the underscore, and the log
                // writes SMART-2.
                case EDevice.SMART_2:
                    {
                        ShowAndLogDebugMessage("SMART-2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMART2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value SMART_2_KB maps to class SMART2KB.
                case EDevice.SMART_2_KB:
                    {
                        ShowAndLogDebugMessage("SMART-2-KB detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMART2KB(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The SMARTneo block holds ten cases, from SMARTneo through SMARTneoKBProV2. Each
                // builds a distinct class, so no two of these enum values share a driver.
                case EDevice.SMARTneo:
                    {
                        ShowAndLogDebugMessage("SMARTneo detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneo(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The log writes SMARTneo-sga with a hyphen and lower case, while the enum value
                // and class are SMARTneoSga.
                case EDevice.SMARTneoSga:
                    {
                        ShowAndLogDebugMessage("SMARTneo-sga detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoSga(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Each KB, Pro and KBPro variant is its own enum value and class, not a flag on
                // the base SMARTneo driver.
                case EDevice.SMARTneoKB:
                    {
                        ShowAndLogDebugMessage("SMARTneoKB detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoKB(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.SMARTneoPro:
                    {
                        ShowAndLogDebugMessage("SMARTneoPro detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoPro(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.SMARTneoKBPro:
                    {
                        ShowAndLogDebugMessage("SMARTneoKBPro detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoKBPro(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Each V2 type has its own V2 driver class instead of reusing the first-generation
                // one. A V2 device routed to the plain SMARTneo case would therefore get a
                // different class.
                case EDevice.SMARTneoV2:
                    {
                        ShowAndLogDebugMessage("SMARTneoV2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoV2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The log text here is SMARTneo-sga-V2, following the hyphenated form of the
                // first-generation Sga message.
                case EDevice.SMARTneoSgaV2:
                    {
                        ShowAndLogDebugMessage("SMARTneo-sga-V2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoSgaV2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.SMARTneoKBV2:
                    {
                        ShowAndLogDebugMessage("SMARTneoKBV2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoKBV2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.SMARTneoProV2:
                    {
                        ShowAndLogDebugMessage("SMARTneoProV2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoProV2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.SMARTneoKBProV2:
                    {
                        ShowAndLogDebugMessage("SMARTneoKBProV2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneoKBProV2(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The enum value, class and log text are all LIBERTY.
                case EDevice.LIBERTY:
                    {
                        ShowAndLogDebugMessage("LIBERTY detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new LIBERTY(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value SIMPLICITYframe maps to class SimplicityFrame, with different casing.
                case EDevice.SIMPLICITYframe:
                    {
                        ShowAndLogDebugMessage("SIMPLICITYframe detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SimplicityFrame(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // VICI_ABF keeps its underscore in the class name, and only the log text uses a
                // space instead.
                case EDevice.VICI_ABF:
                    {
                        ShowAndLogDebugMessage("VICI ABF detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new VICI_ABF(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Despite the shared prefix, SMARTneo3G is outside the ten-case SMARTneo block
                // above and has its own class.
                case EDevice.SMARTneo3G:
                    {
                        ShowAndLogDebugMessage("SMARTneo3G detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new SMARTneo3G(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // COMPACTneo has its own class and does not reuse the CompactComfort or
                // CompactBasic drivers from the COMPACT_3 and COMPACT_2 cases.
                case EDevice.COMPACTneo:
                    {
                        ShowAndLogDebugMessage("COMPACTneo detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new COMPACTneo(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownXCP:
                    {
                        // Fallback driver for XCP devices on UART whose exact type was not
                        // recognised. Unlike the other unknown cases, this one is logged at the
                        // default level.
                        ShowAndLogDebugMessage("Unknown XCP device detected.");
                        // The class name carries the bus (OnUART) while the enum value UnknownXCP
                        // does not. The CAN and LIN fallbacks further down name the bus in both.
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownXCPOnUARTControlbox(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The six cases from LogicS to CBXI build classes from the Legacy namespace. The
                // Legacy prefix on the type name makes the compiler take that namespace's type.
                case EDevice.LogicS:
                    {
                        ShowAndLogDebugMessage("LogicS detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.LogicS(SerialPort)
                            {
                                // Legacy drivers get the version info the same way as the others,
                                // after their constructor has run.
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                case EDevice.LogicB:
                    {
                        ShowAndLogDebugMessage("LogicB detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.LogicB(SerialPort)
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                case EDevice.LogicK:
                    {
                        ShowAndLogDebugMessage("LogicK detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.LogicK(SerialPort)
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                // The log text writes CBX-1 with a hyphen, while the enum value and class are
                // CBX1.
                case EDevice.CBX1:
                    {
                        ShowAndLogDebugMessage("CBX-1 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.CBX1(SerialPort)
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                case EDevice.CBX2:
                    {
                        ShowAndLogDebugMessage("CBX-2 detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.CBX2(SerialPort)
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                // Enum value CBXI maps to class Legacy.CBXi, with a lower-case i, and the log
                // writes CBXi.
                case EDevice.CBXI:
                    {
                        ShowAndLogDebugMessage("CBXi detected.");
                        ControlBoxes = new List<ControlBox>()
                        {
                            new Legacy.CBXi(SerialPort)
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
                // TEBurnIn is also the driver chosen for UnknownTestDevice further down, so two
                // enum values lead to this class.
                case EDevice.TE_BURNIN:
                    {
                        ShowAndLogDebugMessage("TE-BurnIn detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new TEBurnIn(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // HSTOUCH is one of the drivers that take CANDevice and BusType as constructor
                // arguments. Unlike ControlboxVersionInfo, those two values are therefore
                // available while the constructor runs.
                case EDevice.HSTOUCH:
                    {
                        ShowAndLogDebugMessage("HSTOUCH detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new HSTOUCH(SerialPort, SVersionInfo.CANDevice, SVersionInfo.BusType)
                        {
                            // The whole SVersionInfo is assigned afterwards as well, so the driver
                            // receives CANDevice and BusType both as arguments and inside its
                            // version info.
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value HSTOUCH_UI maps to HSTOUCH2 from the UART.Accessory namespace, named
                // with that prefix. Unlike HSTOUCH, its constructor takes only BusType, not
                // CANDevice.
                case EDevice.HSTOUCH_UI:
                    {
                        ShowAndLogDebugMessage("HSTOUCH_UI detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new UART.Accessory.HSTOUCH2(SerialPort, SVersionInfo.BusType)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // DMUI_C is built with the same three constructor arguments as HSTOUCH: port, CAN
                // device and bus type.
                case EDevice.DMUI_C:
                    {
                        ShowAndLogDebugMessage("DMUI_C detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new DMUI_C(SerialPort, SVersionInfo.CANDevice, SVersionInfo.BusType)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // DMUI_HSU_FL also takes CANDevice and BusType, taken from the version info after
                // the address arrays were zeroed.
                case EDevice.DMUI_HSU_FL:
                    {
                        ShowAndLogDebugMessage("DMUI_HSU_FL detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new DMUI_HSU_FL(SerialPort, SVersionInfo.CANDevice, SVersionInfo.BusType)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The enum value and class are HSCLAZ, while the log writes HSC-LAZ.
                case EDevice.HSCLAZ:
                    {
                        ShowAndLogDebugMessage("HSC-LAZ detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new HSCLAZ(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.HSCOV:
                    {
                        // HSCOV is also the driver used for third-party devices, as the log text
                        // says. A match here does not prove the device is an HSC-OV.
                        ShowAndLogDebugMessage("HSC-OV detected (or 3rd party device).");
                        ControlBoxes = new List<ControlBox>()
                        {new HSCOV(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The log text says LogicPower, while the enum value and class are spelled
                // LOGICpower.
                case EDevice.LOGICpower:
                    {
                        ShowAndLogDebugMessage("LogicPower detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new LOGICpower(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The LIN and UART builds of the GD32 touch handset are separate enum values with
                // separate driver classes. The bus is decided by the detected type, not by
                // BusType.
                case EDevice.TOUCH_FX_GD32_LIN:
                    {
                        ShowAndLogDebugMessage("HS Touch FX GD32 LIN detected.");
                        // Enum value TOUCH_FX_GD32_LIN maps to class HSTouchGD32_LIN.
                        ControlBoxes = new List<ControlBox>()
                        {new HSTouchGD32_LIN(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // This is the UART counterpart of the case above, built with class
                // HSTouchGD32_UART.
                case EDevice.TOUCH_FX_GD32_UART:
                    {
                        ShowAndLogDebugMessage("HS Touch FX GD32 Uart detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new HSTouchGD32_UART(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The Paddle GD32 comes in UART and LIN variants (PADDLE_GD32_LIN below), each
                // with its own driver.
                case EDevice.PADDLE_GD32_UART:
                    {
                        ShowAndLogDebugMessage("Paddle GD32 Uart detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new PaddleGD32_UART(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // CBI_HSUF_GD32 is the UART variant, and DMI_HSUF_GD32 further down is the LIN
                // variant of the same handset family.
                case EDevice.CBI_HSUF_GD32:
                    {
                        ShowAndLogDebugMessage("HSUF GD32 Uart detected.");
                        // Enum value CBI_HSUF_GD32 names no bus, but its class is HSUFGD32_UART.
                        ControlBoxes = new List<ControlBox>()
                        {new HSUFGD32_UART(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // This is the LIN counterpart of PADDLE_GD32_UART, using class PaddleGD32_LIN.
                case EDevice.PADDLE_GD32_LIN:
                    {
                        ShowAndLogDebugMessage("Paddle GD32 LIN detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new PaddleGD32_LIN(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // The enum value and class name carry no bus, and only the log message states LIN.
                case EDevice.DMIPaddle_Ology_GD32:
                    {
                        ShowAndLogDebugMessage("DMIPaddle Ology GD32 LIN detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new DMIPaddle_Ology_GD32(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value DMI_HSUF_GD32 maps to class HSUFGD32_LIN, the LIN partner of the
                // CBI_HSUF_GD32 case.
                case EDevice.DMI_HSUF_GD32:
                    {
                        ShowAndLogDebugMessage("HSUF GD32 LIN detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new HSUFGD32_LIN(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value DMI_BLUE maps to class DMIBlue.
                case EDevice.DMI_BLUE:
                    {
                        ShowAndLogDebugMessage("DMI Blue detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new DMIBlue(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                // Enum value AiO_PADDLE_LIN maps to class AiOPaddle_LIN.
                case EDevice.AiO_PADDLE_LIN:
                    {
                        ShowAndLogDebugMessage("AiO Paddle LIN detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new AiOPaddle_LIN(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.LOGIClink:
                    {
                        ShowAndLogDebugMessage("LOGIClink detected.");
                        // When Disable_LL is set, a detected LOGIClink gets only the generic
                        // ControlBox, the same as EDevice.None. The "detected" message above is
                        // still logged, so the log alone does not show which driver was created.
                        if (Disable_LL)
                        {
                            // This generic fallback carries the LOGIClink version info but has no
                            // serial port.
                            ControlBoxes = new List<ControlBox>()
                                {new ControlBox()
                                {
                                    ControlboxVersionInfo = SVersionInfo
                                }
                                };
                        }
                        else
                        {
                            // Only this branch builds the dedicated LOGIClink driver on
                            // SerialPort. The flag is read on every call, so the result can differ
                            // between calls for the same device type.
                            ControlBoxes = new List<ControlBox>()
                                {new LOGIClink(SerialPort)
                                {
                                    ControlboxVersionInfo = SVersionInfo
                                }
                                };
                        }
                        // Both Disable_LL branches reach this single break, so ControlBoxes holds
                        // one element either way.
                        break;
                    }
                // Enum value LOGIC_ISP_D maps to class LogicISP_D.
                case EDevice.LOGIC_ISP_D:
                    {
                        ShowAndLogDebugMessage("Logic ISP D detected.");
                        ControlBoxes = new List<ControlBox>()
                        {new LogicISP_D(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownXCPOnCAN:
                    {
                        // XCP on CAN gets its own fallback driver, separate from the UART one.
                        ShowAndLogDebugMessage("Unknown XCPonCAN device detected.");
                        // The CAN fallback still receives only SerialPort, without the CANDevice
                        // and BusType arguments that the HSTOUCH and DMUI drivers get.
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownXCPOnCANControlbox(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownXCPOnLIN:
                    {
                        // The unknown-family cases from here on log at WARNING level, while
                        // positive matches use the default level. The driver chosen is a generic
                        // one for that protocol family.
                        ShowAndLogDebugMessage("Unknown XCPonLIN device detected.", EDebugLevel.WARNING);
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownXCPOnLINControlbox(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownLogicX:
                    {
                        ShowAndLogDebugMessage("Unknown LogicX device detected.", EDebugLevel.WARNING);
                        // UnknownLogicX uses the same Legacy prefix as the named LogicS, LogicB
                        // and LogicK cases, so its generic driver comes from that namespace too.
                        ControlBoxes = new List<ControlBox>()
                        {new Legacy.UnknownLogicXControlbox(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownCBXX:
                    {
                        ShowAndLogDebugMessage("Unknown CBXX device detected.", EDebugLevel.WARNING);
                        // UnknownCBXXControlbox is written without the Legacy prefix, unlike the
                        // CBX1, CBX2 and CBXi drivers, so its type is found through the using
                        // directives.
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownCBXXControlbox(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownTestDevice:
                    {
                        // An unidentified test device is always treated as TEBurnIn, the same
                        // driver as the TE_BURNIN case. The warning level marks it as an
                        // assumption, not a positive match.
                        ShowAndLogDebugMessage("TE-BurnIn detected. (No other TestDevice currently supported)", EDebugLevel.WARNING);
                        // The stored list looks the same as for TE_BURNIN. Only the warning-level
                        // log records that the type was not positively identified.
                        ControlBoxes = new List<ControlBox>()
                        {new TEBurnIn(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownHandsetDevice:
                    {
                        // An unidentified handset is always treated as HSTOUCH, built with the
                        // same CAN device and bus type arguments as the HSTOUCH case.
                        ShowAndLogDebugMessage("HSTOUCH detected. (No other HandsetDevice currently supported)", EDebugLevel.WARNING);
                        // The resulting driver cannot be told apart from one built by the HSTOUCH
                        // case. Only the warning in the log differs.
                        ControlBoxes = new List<ControlBox>()
                        {new HSTOUCH(SerialPort, SVersionInfo.CANDevice, SVersionInfo.BusType)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownPDPHandSetDevice:
                    {
                        ShowAndLogDebugMessage("UnknownPDPHandset detected.", EDebugLevel.WARNING);
                        // PDP handsets get their own fallback class rather than the HSTOUCH
                        // substitute used for UnknownHandsetDevice above.
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownPDPHandsetDevice(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                case EDevice.UnknownPDPAccessoryDevice:
                    {
                        // PDP accessories and PDP handsets each have their own fallback driver.
                        ShowAndLogDebugMessage("UnknownPDPAccessory detected.", EDebugLevel.WARNING);
                        ControlBoxes = new List<ControlBox>()
                        {new UnknownPDPAccessoryDevice(SerialPort)
                        {
                            ControlboxVersionInfo = SVersionInfo
                        }
                        };
                        break;
                    }
                default:
                    {
                        // Any enum value without its own case falls through to here: a generic
                        // ControlBox without a serial port, logged as a warning. A new EDevice
                        // member needs its own case, or it silently ends up in this branch.
                        ShowAndLogDebugMessage("Unknown device detected.", EDebugLevel.WARNING);
                        // The object built here is the same kind as for EDevice.None. The only
                        // difference is the warning logged above, which None does not write.
                        ControlBoxes = new List<ControlBox>()
                            {new ControlBox()
                            {
                                ControlboxVersionInfo = SVersionInfo
                            }
                        };
                        break;
                    }
            }
            // The return value is the same list object now held in ControlBoxes. Changes made
            // through either reference are visible through the other.
            return ControlBoxes;
        }
    }
}
