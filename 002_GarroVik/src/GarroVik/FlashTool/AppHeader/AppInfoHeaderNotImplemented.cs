/*
 * Stands in for an application header when no header layout can be read: every IAppInfoHeader
 * member returns a fixed placeholder value and ignores its arguments. The constructors store
 * nothing. Setters discard what they are given, so a value written is never read back. Collection
 * and struct getters build a new empty instance on each call. parseAppHeaderInfo and the three
 * support checks return false, and ToString logs a warning. The debug helpers pass each message
 * through a chain of overloads that ends in Communication.Communication.ShowAndLogDebugMessage,
 * tagged with C_DEBUG_NAME and the current thread ID.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;
using Debug = GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.FlashTool.AppHeader
{
    [EditorBrowsable(EditorBrowsableState.Always)]
	public class AppInfoHeaderNotImplemented : IAppInfoHeader
	{
        #region Debug Communication

        /// <summary>
        /// Tag handed to the shared logger so that entries from this class can be told apart. It is
        /// wrapped in a Lazy on every call rather than read directly.
        /// </summary>
        private static string C_DEBUG_NAME = "APPINFO_HEADER";
        
        /// <summary>
        /// The caller-info parameters are filled in by the compiler at the call site. They are
        /// forwarded explicitly so the log records the method that called this helper, not this
        /// helper itself.
        /// </summary>
        protected void ShowAndLogDebugMessage(string s, Debug.EDebugLevel iDebugLevel, Exception e = null
				, [System.Runtime.CompilerServices.CallerFilePath] string filePath = ""
				, [System.Runtime.CompilerServices.CallerMemberName] string memberName = ""
				, [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1 
			)
		{
			// Passes a null port, because this instance has no port to report.
			ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Wraps the ready-made string in a Lazy so that every path reaches the single overload
		/// that takes Lazy&lt;string&gt;.
		/// </summary>
		static void ShowAndLogDebugMessageStatic(string s, Debug.EDebugLevel iDebugLevel, Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null
				, [System.Runtime.CompilerServices.CallerFilePath] string filePath = ""
				, [System.Runtime.CompilerServices.CallerMemberName] string memberName = ""
				, [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1 
			)
		{
			ShowAndLogDebugMessageStatic(new Lazy<string>( () => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Every overload ends here. The tag, the thread ID and the message are all passed as Lazy
		/// values, so the logger can skip building them.
		/// </summary>
		static void ShowAndLogDebugMessageStatic(Lazy<string> s, Debug.EDebugLevel iDebugLevel, Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null
				, [System.Runtime.CompilerServices.CallerFilePath] string filePath = ""
				, [System.Runtime.CompilerServices.CallerMemberName] string memberName = ""
				, [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1 
			)
		{
			Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Logs a message followed by a byte buffer shown as hex.
		/// </summary>
		void ShowAndLogDebugMessage(string s, Debug.EDebugLevel iDebugLevel, byte[] data
				, [System.Runtime.CompilerServices.CallerFilePath] string filePath = ""
				, [System.Runtime.CompilerServices.CallerMemberName] string memberName = ""
				, [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1 
			)
		{
			// BitConverter.ToString joins the bytes with dashes, so {0x01, 0xAB} is appended as
			// "01-AB". A null or zero-length buffer is appended as "null|empty". The text is only
			// built if the Lazy is evaluated.
			ShowAndLogDebugMessageStatic(new Lazy<string>
				(
					() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")
				)
				, iDebugLevel, null
				, null, filePath, memberName, callingLineNum);
		}
        
		#endregion // Debug Communication

		/// <summary>
		/// Both parser-taking constructors ignore their arguments. Endian therefore stays
		/// LittleEndian whatever oEndianess is passed.
		/// </summary>
		public AppInfoHeaderNotImplemented(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
			: this()
		{
        }

		public AppInfoHeaderNotImplemented(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
		{
        }

		public AppInfoHeaderNotImplemented()
		{
        }

		#region Public Interface (IAppInfoHeader)
		public EAPPINFO_ID AppInfoID
		{
			get { return EAPPINFO_ID.UNKNOWN; }
		}

		public EEndian Endian
		{
			get
			{
				// Fixed value. It does not depend on the constructor arguments.
				return EEndian.LittleEndian;
			}
		}

		public Version AppVersion
		{
			get
			{
				// Built with three components, so the Version's Revision is -1. AppVersion4String
				// nevertheless reports four zeros.
				return new Version(0, 0, 0);
			}
			// The empty setter accepts assignments without storing them. Every settable property
			// below works the same way.
			set { }
		}

		public int AppVersionSecretPatchLevel
		{
			get
			{
				return 0;
			}
			set { }
		}

		public string AppVersion3String
		{
			get
			{
				return "0.0.0"; 
			}
		}

		public string AppVersion4String
		{
			get
			{
				return "0.0.0.0";
			}
		}

		/// <summary>
		/// Fixed text. AppVersionSecretPatchLevel is never used to build it.
		/// </summary>
		public string AppVersionWSecretPatchLevelString
		{
			get
			{
				return "0.0.0.0"; 
			}
		}

		public string BuildDateString
		{
			get
			{
				return ""; 
			}
			set { }
		}

		public string BuildTimeString
		{
			get
			{
				return ""; 
			}
			set { }
		}

		public string DeviceOrFirmwareName
		{
			get
			{
				return "Unknown";
			}
			set { }
		}

		public EBuildType BuildType
		{
			get
			{
				return EBuildType.UNKNOWN;
			}
			set { }
		}

		public EOSType OSType
		{
			get
			{
				return EOSType.UNKNOWN;
			}
			set { }
		}

		public Version OSVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string OSVersionString
		{
			get
			{
				return "0.0.0.0";
			}
		}

		public EMCUModel MCUModel
		{
			get
			{
				return EMCUModel.UNKNOWN;
			}
			set { }
		}

		public EPointerModel PointerModel
		{
			get
			{
				// Returns a concrete model rather than an UNKNOWN value, unlike the neighbouring
				// enum properties.
				return EPointerModel.NEAR_2_FAR_2;
			}
			set { }
		}

		public EAlignmentModel AlignmentModel
		{
			get
			{
				return EAlignmentModel.UNKNOWN;
			}
			set { }
		}

		public int AlignmentLimit
		{
			get
			{
				return 0;
			}
			set { }
		}

		public ETargetPlatformType TargetPlatform
		{
			get
			{
				return ETargetPlatformType.Unknown;
			}
			set { }
		}

		public EMCUFamilyType MCUType
		{
			get
			{
				return EMCUFamilyType.UNKNOWN;
			}
		}

		public EMCUGroup MCUGroup
		{
			get
			{
				return EMCUGroup.UNKNOWN;
			}
		}

		public EProductLine ProductLine
		{
			get
			{
				return EProductLine.UNKNOWN;
			}
			set { }
		}

		public EFWPlatformType FirmwareType
		{
			get
			{
				return EFWPlatformType.UNKNOWN;
			}
			set { }
		}

		public int BillOfMaterial
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int MCUCoreFrequency
		{
			get
			{
				return 0;
			}
			set { }
		}

		public EParameterRuntimeLocation ParameterRuntimeLocation
		{
			get
			{
				return EParameterRuntimeLocation.UNKNOWN;
			}
			set { }
		}

		public bool ExternalOscillatorUsed
		{
			get
			{
				return false;
			}
			set { }
		}

		public bool DefaultParameterSetIncluded
		{
			get
			{
				return false;
			}
			set { }
		}

		public int NumberMemoPositions
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int NumberMFChannels
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int NumberPWMChannels
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int NumberMotorChannels
		{
			get
			{
				return 0;
			}
		}

		public int NumberMFGroups
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int NumberPWMGroups
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int NumberMotorGroups
		{
			get
			{
				return 0;
			}
		}

		public Version ConfigVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string ConfigVersionString
		{
			get
			{
				return "";
			}
		}

		public Version FactoryParameterVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string FactoryParameterVersionString
		{
			get
			{
				return "0.0.0.0"; 
			}
		}

		public Version AdaptiveParameterVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string AdaptiveParameterVersionString
		{
			get
			{
				return "0.0.0.0";
			}
		}

		public Version DiagVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string DiagVersionString
		{
			get
			{
                return "0.0.0.0"; 
			}
		}

		public ECASType CASType
		{
			get
			{
				return ECASType.UNKNOWN;
			}
			set { }
		}

		public Version CASVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string CASVersionString
		{
			get
			{
				return "0.0.0.0"; 
			}
		}

		public Version DORTERIOVersion
		{
			get
			{
				return new Version(0, 0, 0, 0);
			}
			set { }
		}

		public string DORTERIOVersionString
		{
			get
			{
				return "0.0.0.0"; 
			}
		}

		public ELDPType DORTERIOType
		{
			get
			{
				return ELDPType.UNKNOWN;
			}
			set { }
		}

		public int MaxNetworkNodes
		{
			get
			{
				return 0;
			}
			set { }
		}

		public int MaxNetworkBaudrate
		{
			get
			{
				return 0;
			}
			set { }
		}

		public List<AppInfoHeaderAbstract.clsProductInfoTableEntry> SupportedProductInfoList
		{
			get
			{
				// A new empty list is returned on each get. Adding items to it changes nothing on
				// this object, and two gets never return the same instance.
				return new List<AppInfoHeaderAbstract.clsProductInfoTableEntry>();
			}
			set { }
		}

		public EVCSInfoType VCSType
		{
			get
			{
				// Fixed at SVN even though GITInfo is also exposed.
				return EVCSInfoType.SVN;
			}
			set { }
		}

		public AppInfoHeaderAbstract.SSVNInfo SVNInfo
		{
			get
			{
				// Each get returns a newly constructed default struct value.
				AppInfoHeaderAbstract.SSVNInfo oSVNInfo = new AppInfoHeaderAbstract.SSVNInfo();
				return oSVNInfo;
			}
			set { }
		}

		public AppInfoHeaderAbstract.SGITInfo GITInfo
		{
			get
			{
				AppInfoHeaderAbstract.SGITInfo oGITInfo = new AppInfoHeaderAbstract.SGITInfo();
				return oGITInfo;
			}
			set { }
		}

		public string UserName
		{
			get
			{
				return ""; 
			}
			set { }
		}

		public string ComputerName
		{
			get
			{
				return ""; 
			}
			set { }
        }

		public string ProjectRoot
		{
			get
			{
				return ""; 
			}
			set { }
		}

		public int NumberOfChangedFiles
		{
			get
			{
				return 0;
			}
			set { }
		}

		public List<string> ListOfChangedFiles
		{
			get
			{
				return new List<string>();
			}
			set { }
		}

		public List<AppInfoHeaderAbstract.SFlashBlockOrganization> FlashBlockOrganization
		{
			get
			{
				return new List<AppInfoHeaderAbstract.SFlashBlockOrganization>();
			}
			set { }
		}

		public AppInfoHeaderAbstract.SCRCBlockOrganization CRCBlockOrganization
		{
			get
			{
				return new AppInfoHeaderAbstract.SCRCBlockOrganization();
			}
			set { }
		}

		public AppInfoHeaderAbstract.SCRCBlockOrganization CRCHeaderBlockOrganization
		{
			get
			{
				return new AppInfoHeaderAbstract.SCRCBlockOrganization(); 
			}
			set { }
		}


		/// <summary>
		/// Logs a WARNING on every call, including implicit calls from string concatenation or
		/// formatting.
		/// </summary>
		public override string ToString()
		{
			ShowAndLogDebugMessage("AppHeader Not Supported", Debug.EDebugLevel.WARNING);
			return "AppHeader Not Supported";
		}

		/// <summary>
		/// Always reports failure, so callers that check the result see that nothing was parsed.
		/// </summary>
		public bool parseAppHeaderInfo()
		{
			return false;
		}

		/// <summary>
		/// The three support checks return false for every input.
		/// </summary>
		public bool isProductTypeSupported(EProductType oProductType)
		{
			return false;
		}

		public bool isDeviceSupported(EDevice oDeviceType, EProductType oProductType)
		{
			return false;
		}

		public bool isProductVariantSupported(EProductType oProductType, EInternalProductVariant oProductVariant)
		{
			return false;
		}
		#endregion
	}
}
