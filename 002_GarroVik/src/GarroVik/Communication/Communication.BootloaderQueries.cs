/*
 * Probes a serial link for the bootloaders this tool can flash, one protocol at a time, and parses
 * extended bootloader version records. GetConnectedBootloader runs the private GetConnected probes
 * in a fixed order, and each probe starts only while nothing has been found yet. Most probes check
 * the port, report progress through UpdateCommInfo and put their candidate object into the shared
 * Bootloader property before connecting. On a hit they read the version and hand it to
 * InitBootloader; on a miss they put an UnknownBootloader back into Bootloader. Probes return the
 * device type on success, Unknown when a device answered but its version could not be read, and
 * None otherwise, while the static ParseExtendetBootloaderInfo decodes a raw version record on its
 * own.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.LIN.BL;
using GarroVik.Communication.UART.BL;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.CAN.BL;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication
{        
    /// <summary>
    /// Implements the Communication class for all bootloader implementations.
    /// </summary>
    public partial class Communication : IDeviceDetection
    {
        // METHODS //

		public EBootloaderClasses GetConnectedBootloader(EBootloaderClasses oBootloaderClass, bool bFullAddressRangeScan, out bool bBusCollisionDetected, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Stays None until a probe reports something. Every later probe is guarded on None, so
            // the first probe with any other result, Unknown included, ends the search.
            EBootloaderClasses enBootloaderClass = EBootloaderClasses.None;
            var oStructBootloaderInfo = new StructBootloaderInfo(true);
	        bBusCollisionDetected = false;
	        
	        
            // A closed port ends the search without running any probe or reporting through
            // UpdateCommInfo.
            if(!oSerial.IsOpen)
            	return EBootloaderClasses.None;
            
            
			// An exact LOGICLINK_API_FLASHER request runs only the LOGIClink probe, and only when
			// Disable_LL is false. Any other mask, even one holding that flag among others, goes
			// through the protocol chain below, which has no LOGIClink step.
			if (oBootloaderClass == EBootloaderClasses.LOGICLINK_API_FLASHER)
			{
				if(!Disable_LL && enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.LOGICLINK_API_FLASHER))
					enBootloaderClass = GetConnectedLOGIClinkBootloaderEmulation();
			}
			else
			{
				//Legacy PIC detectione etc. to avoid compatibility issues with production version
				if (enBootloaderClass == EBootloaderClasses.None && LegacyDeviceDetection && oBootloaderClass.HasFlag(EBootloaderClasses.LD_CYPRESS))
					enBootloaderClass = GetConnectedLDCypressBootloader();

				// The order of these steps is the probe order, so moving one changes which
				// bootloader wins when a device would answer more than one protocol.
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.LD__R8C_STM32_FM4_STM8)) 
					enBootloaderClass = GetConnectedLDBootloader();
				
				// bFullAddressRangeScan is passed only to the CAN and MISADEX probes; the other
				// probes try a single fixed target.
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.LD_CAN__FM3)) 
					enBootloaderClass = GetConnectedLDCANBootloader(bFullAddressRangeScan);
				
				// Steps gated on LegacyDeviceDetection are skipped entirely when it is false, even
				// if the mask asks for them.
				if (enBootloaderClass == EBootloaderClasses.None && LegacyDeviceDetection && oBootloaderClass.HasFlag(EBootloaderClasses.PIC_HSBUS)) 
					enBootloaderClass = GetConnectedPICHSBUSBootloader();
				
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.LD_HSBUS__STM8)) 
					enBootloaderClass = GetConnectedLDPSBootloader();
				
				if (enBootloaderClass == EBootloaderClasses.None && LegacyDeviceDetection && oBootloaderClass.HasFlag(EBootloaderClasses.PIC)) 
					enBootloaderClass = GetConnectedPICBootloader();
				
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8)) 
					enBootloaderClass = GetConnectedLDLINBootloader();
				
				// The LIN and UART MISADEX probes both write bBusCollisionDetected. The caller only
				// sees the value from the last MISADEX probe that ran.
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.MISADEX_LIN)) 
					enBootloaderClass = GetConnectedMISADEXBootloaderOnLIN(out bBusCollisionDetected, bFullAddressRangeScan, oDeviceClassification);
				
				if (enBootloaderClass == EBootloaderClasses.None && oBootloaderClass.HasFlag(EBootloaderClasses.MISADEX_UART))
					enBootloaderClass = GetConnectedMISADEXBootloaderOnUART(out bBusCollisionDetected, bFullAddressRangeScan, oDeviceClassification);
				
				if (enBootloaderClass == EBootloaderClasses.None && LegacyDeviceDetection && oBootloaderClass.HasFlag(EBootloaderClasses.FASTLIN_BOOTROM)) 
					enBootloaderClass = GetConnectedFastLINBootloader();
			}
            
            // The result is read back from Bootloader, the object the winning probe left there,
            // rather than from the probe's own return value. For an Unknown result this still asks
            // that object for its type.
            if(enBootloaderClass != EBootloaderClasses.None)
            	return Bootloader.GetDeviceType();
            else
            	return enBootloaderClass;
        }

		/// <summary>
		/// Probes the LD bootloader: Connect must succeed and IsAlive must hold before the version
		/// is read. A failed version read after a live answer gives Unknown and keeps the probe
		/// object in Bootloader, so GetConnectedBootloader returns that object's type.
		/// </summary>
		private EBootloaderClasses GetConnectedLDBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "LD BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for R8C/STM32/FM4/STM8 LD bootloader...", EDebugLevel.INFORMATION);
			
			var ldBootloader = new LDBootloader(oSerial);
			Bootloader = ldBootloader;
			// Bootloader already points at the candidate here, so Connect and IsAlive run while it
			// is the shared instance; only the miss branch below replaces it.
			if(!ldBootloader.Connect().IsError && ldBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "LD BL", "");
				if(ldBootloader.GetVersion(out stLDBootloaderInfo))
				{
					ldBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(ldBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return ldBootloader.GetDeviceType();
				}
				else
				{
					UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "LD BL", "");
					
					return EBootloaderClasses.Unknown;
				}
			}
			else
				Bootloader = new UnknownBootloader(SerialPort);
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Runs the same sequence as the LD probe over LDBootloaderOnLIN, and also reports
		/// NO_DEVICE_DETECTED when nothing answers.
		/// </summary>
		private EBootloaderClasses GetConnectedLDLINBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "LD LIN BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for (R8C/STM32/FM4/)STM8 LD-LIN bootloader...", EDebugLevel.INFORMATION);
			
			var ldBootloader = new LDBootloaderOnLIN(oSerial);
			Bootloader = ldBootloader;
			if(!ldBootloader.Connect().IsError && ldBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "LD LIN BL", "");
				if(ldBootloader.GetVersion(out stLDBootloaderInfo))
				{
					ldBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(ldBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return ldBootloader.GetDeviceType();
				}
				else
				{
					UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "LD LIN BL", "");
					
					return EBootloaderClasses.Unknown;
				}
			}
			else
				Bootloader = new UnknownBootloader(SerialPort);
			
            UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "LD LIN BL", "");
			return EBootloaderClasses.None;
		}

		/// <summary>
		/// Tries up to eight CAN targets. With bFullAddressRangeScan each index 0..7 is passed to
		/// the LDCANBootloader constructor; without it, one default-constructed probe runs and the
		/// loop breaks after the first pass. In a full scan where a device answers only at index 3,
		/// indices 0..2 miss, the counter reads 3 and InitBootloader gets 3 as its extra argument.
		/// </summary>
		private EBootloaderClasses GetConnectedLDCANBootloader(bool bFullAddressRangeScan = false)
		{	
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "LD CAN BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for FM3 LD-CAN bootloader...", EDebugLevel.INFORMATION);
			
			try
			{	
				// BootloaderList is reset before the scan, so the finally block judges only
				// entries added during this call.
				BootloaderList = new List<IBootloader>();
				var nInstanceCounter = 0;
				
				for (byte bIndex = 0; bIndex < 8; bIndex++)
				{
					byte bCurrentByte = bIndex;
					LDCANBootloader ldcanBootloader;
					if (bFullAddressRangeScan) 
					{
						ldcanBootloader = new LDCANBootloader(oSerial, bCurrentByte);
					}
					else 
					{
						ldcanBootloader = new LDCANBootloader(oSerial);
					}
					// A missed index leaves its object in Bootloader until the next index replaces
					// it or the finally block runs.
					Bootloader = ldcanBootloader;
					if(!ldcanBootloader.Connect().IsError && ldcanBootloader.IsAlive())
					{					
						UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "LD CAN BL", nInstanceCounter.ToString());
						
						if(ldcanBootloader.GetVersion(out stLDBootloaderInfo))
						{
							ldcanBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
							InitBootloader(ldcanBootloader.GetDeviceType(), stLDBootloaderInfo, bCurrentByte);
							
							return ldcanBootloader.GetDeviceType();
						}
						else
						{
							UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "LD CAN BL", nInstanceCounter.ToString());
							
							return EBootloaderClasses.Unknown;
						}
					}
					// nInstanceCounter rises once per missed index, so it always equals bIndex
					// when it is reported.
					nInstanceCounter++;
					
					if (!bFullAddressRangeScan) 
						break;
				}
			}
			finally
			{
				// The finally block also runs on the success and Unknown returns above. Bootloader
				// therefore keeps the probe object only if BootloaderList has gained an entry by
				// then, and this method itself adds none.
				if(BootloaderList == null || BootloaderList.Count == 0)
					Bootloader = new UnknownBootloader(SerialPort);
			}
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Probes a PIC over HSBUS with the same connect, IsAlive and version sequence as the LD
		/// probe.
		/// </summary>
		private EBootloaderClasses GetConnectedPICHSBUSBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "PIC BL HSBus", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for PIC HSBUS bootloader...", EDebugLevel.INFORMATION);
			
			var picOnHSBUSBootloader = new PICOnCANBootloaderHSBUS(oSerial);
			Bootloader = picOnHSBUSBootloader;
			if(!picOnHSBUSBootloader.Connect().IsError && picOnHSBUSBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "PIC BL HSBus", "");
				if(picOnHSBUSBootloader.GetVersion(out stLDBootloaderInfo))
				{
					picOnHSBUSBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(picOnHSBUSBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return picOnHSBUSBootloader.GetDeviceType();
				}
				else
				{
					UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "PIC BL HSBus", "");
					
					return EBootloaderClasses.Unknown;
				}
			}
			else
				Bootloader = new UnknownBootloader(SerialPort);
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Probes STM8 LD-PS over LDOnCANBootloaderPS with the same sequence. A miss replaces
		/// Bootloader with an UnknownBootloader and returns None.
		/// </summary>
		private EBootloaderClasses GetConnectedLDPSBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "LD PS BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for STM8 LD-PS bootloader...", EDebugLevel.INFORMATION);
			
			var ldOnHSBUSBootloader = new LDOnCANBootloaderPS(oSerial);
			Bootloader = ldOnHSBUSBootloader;
			if(!ldOnHSBUSBootloader.Connect().IsError && ldOnHSBUSBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "LD PS BL", "");
				if(ldOnHSBUSBootloader.GetVersion(out stLDBootloaderInfo))
				{
					ldOnHSBUSBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(ldOnHSBUSBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return ldOnHSBUSBootloader.GetDeviceType();
				}
				else
				{
					UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "LD PS BL", "");
					return EBootloaderClasses.Unknown;
				}
			}
			else
				Bootloader = new UnknownBootloader(SerialPort);
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Legacy PIC probe, reached only when LegacyDeviceDetection is on.
		/// </summary>
		private EBootloaderClasses GetConnectedPICBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "PIC BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for PIC bootloader...", EDebugLevel.INFORMATION);
			
			var picBootloader = new PICBootloader(oSerial);
			Bootloader = picBootloader;
			if(!picBootloader.Connect().IsError && picBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "PIC BL", "");
				if(picBootloader.GetVersion(out stLDBootloaderInfo))
				{
					picBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(picBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return picBootloader.GetDeviceType();
				}
				else
				{
					UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION_FAILED, "PIC BL", "");
					return EBootloaderClasses.Unknown;
				}
			}
			else
				Bootloader = new UnknownBootloader(SerialPort);
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Finds MISADEX slaves on a LIN bus. Search4Slaves lists the answering addresses, then
		/// each address goes to Detection_MISADEX_LIN_Bootloader together with the classification
		/// filter.
		/// </summary>
		private EBootloaderClasses GetConnectedMISADEXBootloaderOnLIN(out bool bBusCollisionDetected, bool bFullAddressRangeScan = false, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
		{
			SCommunicationError oWorstCommunicationError = new SCommunicationError(ECommunicationError.NONE);
			
			var enDeviceBootloaderClasses = EBootloaderClasses.None;
			var objMISADEXBootloaderInfo = new StructBootloaderInfo(true);
			var bAdresses = new List<byte>();
			
			// Assigned up front so the out parameter is false on the early returns for a closed
			// port or a wrong port type.
			bBusCollisionDetected = false;
			
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			// LIN MISADEX detection needs a shared LIN port wrapper, so other port types skip this
			// probe quietly.
			if(!(oSerial is GarroVik.Communication.Wrapper.LIN.ISharedPortWrapperLIN))
				return EBootloaderClasses.None;
			
			ShowAndLogDebugMessage("Testing for MISADEX bootloader...", EDebugLevel.INFORMATION);
			
            UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "MISADEX BL slave", "");
			try
			{
	            // Search4Slaves sets bBusCollisionDetected and fills bAdresses. An error result
	            // returns None without reporting a detection failure.
	            oWorstCommunicationError = UnknownMISADEXBootloaderOnLIN.Search4Slaves(out bAdresses, (GarroVik.Communication.Wrapper.LIN.ISharedPortWrapperLIN)oSerial, out bBusCollisionDetected);
	            if (oWorstCommunicationError.IsError)
	                return enDeviceBootloaderClasses;
	            // AffectedDataBytesOrElements is taken as the slave count; zero means no slave
	            // answered, and that is reported as NO_BOOTLOADER_DETECTED.
	            if (oWorstCommunicationError.AffectedDataBytesOrElements < 1)
	            {
	            	UpdateCommInfo(ECommInfoUpdate.NO_BOOTLOADER_DETECTED, "MISADEX BL slave", "");
	                return enDeviceBootloaderClasses;
	            }
	            
		        int instanceCounter = 0;
		        BootloaderList = new List<IBootloader>();
		        
		        // Each address overwrites both the result and bBusCollisionDetected, so the method
		        // returns what the last address gave. With addresses 0x10 and 0x11, a match on
		        // 0x10 followed by None on 0x11 returns None.
		        foreach (byte bAdress in bAdresses)
		        {
			        UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "MISADEX BL slave", instanceCounter.ToString());
			        
			        enDeviceBootloaderClasses = Detection_MISADEX_LIN_Bootloader(bAdress, oDeviceClassification, out bBusCollisionDetected);
			        
			        instanceCounter++;
		        }
		        return enDeviceBootloaderClasses;
			}
			finally
			{
				// Early returns happen before BootloaderList is replaced, so there the check sees
				// the list left by an earlier call.
				if(BootloaderList == null || BootloaderList.Count == 0)
					Bootloader = new UnknownBootloader(SerialPort);
			}
		}
		
		/// <summary>
		/// Probes one MISADEX device over UART at address 0 and keeps it only if its product line
		/// matches a flag in oDeviceClassification: OFFICE needs CONTROLBOX, HANDSET needs HANDSET,
		/// and COMMON needs ACCESSORY.
		/// </summary>
		private EBootloaderClasses GetConnectedMISADEXBootloaderOnUART(out bool bBusCollisionDetected, bool bFullAddressRangeScan = false, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
		{
			var stMISADEXBootloaderInfo = new StructBootloaderInfo(true);
			
			bBusCollisionDetected = false;
			
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for MISADEX bootloader...", EDebugLevel.INFORMATION);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "MISADEX BL slave", "");
			var unknownMISADEXBootloader = new UnknownMISADEXBootloaderOnUART(oSerial, 0);
			Bootloader = unknownMISADEXBootloader;
			if(!unknownMISADEXBootloader.Connect().IsError && unknownMISADEXBootloader.IsAlive())
			{
				UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_INFO_READOUT, "MISADEX BL slave", "");
				
				if (unknownMISADEXBootloader.GetVersion(out stMISADEXBootloaderInfo))
				{
					unknownMISADEXBootloader.BootloaderVersionInfo = stMISADEXBootloaderInfo;
					// InitBootloader runs before the classification filter, so a device that is
					// filtered out below has still been initialised.
					InitBootloader(unknownMISADEXBootloader.GetDeviceType(), stMISADEXBootloaderInfo, oDeviceClassification);
					
					// The cast expects GetVersion to have stored an SXModemBootloaderInfo in
					// SpecificBootloaderInfo; any other type throws InvalidCastException here.
					switch (((UnknownMISADEXBootloader.SXModemBootloaderInfo)stMISADEXBootloaderInfo.SpecificBootloaderInfo).ProductLine)
					{
						case EProductLine.OFFICE:
							if(oDeviceClassification.HasFlag(EDeviceClassifications.CONTROLBOX))
								return Bootloader.GetDeviceType();

							// A break on a filtered-out product line falls through to the reset
							// below. With oDeviceClassification set to HANDSET only, an OFFICE
							// device ends as None with an UnknownBootloader in Bootloader.
							break;
						case EProductLine.HANDSET:
							if(oDeviceClassification.HasFlag(EDeviceClassifications.HANDSET))
								return Bootloader.GetDeviceType();

							break;
						case EProductLine.COMMON:
							if(oDeviceClassification.HasFlag(EDeviceClassifications.ACCESSORY))
								return Bootloader.GetDeviceType();

							break;
						// An unlisted product line returns None at once and leaves the probe
						// object in Bootloader.
						default:
							return EBootloaderClasses.None;
					}
				}
				else
					return EBootloaderClasses.Unknown;
			}
			
            Bootloader = new UnknownBootloader(SerialPort);
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Cypress probe whose transport follows the port: a LIN shared-port wrapper gets
		/// CypressBootloaderOnLIN, and anything else gets CypressBootloaderOnUART. Unlike the LD
		/// probes, it reports no readout or failure step.
		/// </summary>
		private EBootloaderClasses GetConnectedLDCypressBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "Cypress BL", "");
			if(!oSerial.IsOpen)
			{
		    	UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
		    
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for LD Cypress Bootloader...", EDebugLevel.INFORMATION);
			
			UnknownBootloader boorLDCypressBootloader;
			if(oSerial is ISharedPortWrapperLIN)
				boorLDCypressBootloader = new CypressBootloaderOnLIN(oSerial);
			else
				boorLDCypressBootloader = new CypressBootloaderOnUART(oSerial);
			
			Bootloader = boorLDCypressBootloader;
			if(!boorLDCypressBootloader.Connect().IsError && boorLDCypressBootloader.IsAlive())
			{
				if (boorLDCypressBootloader.GetVersion(out stLDBootloaderInfo))
				{
					boorLDCypressBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(boorLDCypressBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return boorLDCypressBootloader.GetDeviceType();
				}
				else
					return EBootloaderClasses.Unknown;
			}
			
			Bootloader = new UnknownBootloader(SerialPort);
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// Legacy FastLIN boot-ROM probe, with the same sequence and reporting as the Cypress
		/// probe.
		/// </summary>
		private EBootloaderClasses GetConnectedFastLINBootloader()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true);
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "FastLIN BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for FASTLIN bootloader...", EDebugLevel.INFORMATION);
			
			var fastSerialBootloader = new FastLINBootROMBootloader(oSerial);
			Bootloader = fastSerialBootloader;
			if(!fastSerialBootloader.Connect().IsError && fastSerialBootloader.IsAlive())
			{
				if (fastSerialBootloader.GetVersion(out stLDBootloaderInfo))
				{
					fastSerialBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					InitBootloader(fastSerialBootloader.GetDeviceType(), stLDBootloaderInfo);
					
					return fastSerialBootloader.GetDeviceType();
				}
				else
					return EBootloaderClasses.Unknown;
			}
			Bootloader = new UnknownBootloader(SerialPort);
			
			return EBootloaderClasses.None;
		}
		
		/// <summary>
		/// LOGIClink probe. Disable_LL is checked here as well as in GetConnectedBootloader, before
		/// any progress report.
		/// </summary>
		private EBootloaderClasses GetConnectedLOGIClinkBootloaderEmulation()
		{
			var stLDBootloaderInfo = new StructBootloaderInfo(true );
			
			if(Disable_LL)
				return EBootloaderClasses.None;
			
			UpdateCommInfo(ECommInfoUpdate.BOOTLOADER_DETECTION, "LL BL", "");
			if(!oSerial.IsOpen)
			{
				UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
				
				return EBootloaderClasses.None;
			}
			
			ShowAndLogDebugMessage("Testing for LOGIClink (bootloader emulation)...", EDebugLevel.INFORMATION);
			
			IBootloader logiClinkBootloader = new LOGIClink(oSerial);
			Bootloader = logiClinkBootloader;
			if(!logiClinkBootloader.Connect().IsError && logiClinkBootloader.IsAlive())
			{
				if (logiClinkBootloader.GetVersion(out stLDBootloaderInfo))
				{
					logiClinkBootloader.BootloaderVersionInfo = stLDBootloaderInfo;
					// InitBootloader receives LOGICLINK_API_FLASHER as a fixed class, while the
					// return value still comes from the object's GetDeviceType.
					InitBootloader(EBootloaderClasses.LOGICLINK_API_FLASHER, stLDBootloaderInfo);
					
					return logiClinkBootloader.GetDeviceType();
				}
				else
					return EBootloaderClasses.Unknown;
			}
				
			Bootloader = new UnknownBootloader(SerialPort);
			return EBootloaderClasses.None;
		}

        // STATIC METHODS //

        /// <summary>
        /// Returns detailed information about the BootloaderInfos read from connected device.
        /// </summary>
        /// <param name="aData"></param>
        /// <param name="StructBootloaderInfo"></param>
        /// <param name="enProductType"></param>
        /// <returns></returns>
        public static SCommunicationError ParseExtendetBootloaderInfo(byte[] aData, out StructBootloaderInfo StructBootloaderInfo, out EProductType enProductType)
        {
            // Both out values get defaults first, so every error return still hands back a fresh
            // info and an UNKNOWN product type.
            StructBootloaderInfo = new StructBootloaderInfo(true);
            enProductType = EProductType.UNKNOWN;

            // Bytes 0..1 hold the total record length in the machine's byte order, as BitConverter
            // reads it. Arrays shorter than three bytes throw here or on the next read, before any
            // length check.
            var nLen = BitConverter.ToUInt16(aData, 0);
            SCommunicationError sCommunicationError;

            var nMsgSpecification = aData[2];
            // The stated length must match the array length exactly; a 30-byte array whose length
            // field says 28 fails with VERSION_INFO_ERROR.
            if (nLen != aData.Length)
                return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);

            StructBootloaderInfo = new StructBootloaderInfo(true);

            // Only message format 0 is understood; any other value in byte 2 gives
            // PARAMETER_ERROR.
            if (nMsgSpecification == 0)
            {
                // Format 0 is fixed at 28 bytes. The serial halves sit at 4..11 and 12..19, the
                // product type at 20..21, the version at 22..23 and the MCU model at 24..25; bytes
                // 3, 26 and 27 are not read.
                if (aData.Length != 28)
                    return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);

                // Only the low 12 bits of the UInt16 at offset 20 count as the product type. On a
                // little-endian machine, bytes 0x34 and 0x12 give 0x1234, which the mask turns
                // into 0x234; byte 21 thus also feeds the top of this value.
                enProductType = (EProductType)(BitConverter.ToUInt16(aData, 20) & 0x0FFF);
                var nSoftwareFunctionQualifier = aData[21]; // not used any more!

                var nMCUModel = (EMCUModel)BitConverter.ToUInt16(aData, 24);
                // Byte 22 is the major and byte 23 the minor version, so bytes 2 and 5 give
                // version 2.5.
                var version = new Version(aData[22], aData[23]);

                StructBootloaderInfo.MCUModel = nMCUModel;
                StructBootloaderInfo.SWVersion = version;

                // Only the MISADEX product types get the serial parsing. Other types still return
                // NONE, with just the MCU model and version filled in.
                switch (enProductType)
                {
                    case EProductType.BOOTLOADER_TLE_MISADEX:
                    case EProductType.BOOTLOADER_MISADEX_LIN:
                        // This copies the MCU model and version into a new info, adding the MISADEX
                        // type and multi-device support.
                        StructBootloaderInfo = new StructBootloaderInfo(StructBootloaderInfo) { BootloaderType = EBootloader.MISADEX, MultiDeviceSupport = true };

                        // The two 8-byte serial halves are copied out and parsed into the new
                        // info, and any parse error is returned in place of NONE.
                        var lowerShortSerial = new byte[8];
                        var upperShortSerial = new byte[8];
                        Array.Copy(aData, 4, lowerShortSerial, 0, 8);
                        Array.Copy(aData, 12, upperShortSerial, 0, 8);
                        sCommunicationError = UnknownMISADEXBootloader.ParseBootloaderInfos(lowerShortSerial, upperShortSerial, ref StructBootloaderInfo);
                        if (sCommunicationError.IsError) return sCommunicationError;
                        break;


                }
            }
            else
                return new SCommunicationError(ECommunicationError.PARAMETER_ERROR);

            return new SCommunicationError(ECommunicationError.NONE);
        }

    }
}
