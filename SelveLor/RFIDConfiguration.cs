using System;

namespace SelveLor
{
	/// <summary>
	/// Represents the configuration of the reader.
	/// </summary>
	public sealed class RFIDConfiguration {
	
		// Values
		internal const byte DEFAULT_AFI_ADDRESS = 0;
		internal const ushort DEFAULT_TRIGGER_PERIOD = 300;	// *100 us
		internal const ushort DEFAULT_SWITCHING_PERIOD = 300;	// *100 us
		internal const byte DEFAULT_START_ADDRESS_READ = 0;
		internal const byte DEFAULT_NUMBER_BLOCKS_READ = 1;
		internal const byte DEFAULT_START_ADDRESS_WRITE = 5;
		internal const byte DEFAULT_NUMBER_BLOCKS_WRITE = 1;
		internal const byte DEFAULT_DATA_TO_WRITE_SIZE = 72;
		// ISO 15693
		internal const int DEFAULT_TRANSMISSION_POWER = 4000;	// miliwatts
		internal const byte DEFAULT_NETWORK_ADRESS = 0x00;
		internal const byte DEFAULT_EASLEVEL = 0xFF;
		internal const byte DEFAULT_DATA_RATE = 0x01;
		internal const byte DEFAULT_TRANSPONDERS_IN_RANGE = 32;
		internal const bool DEFAULT_FASTCODING = true;
		internal const RFIDModulationIndex DEFAULT_MODULATION_INDEX = RFIDModulationIndex.MI_10;
		internal const RFIDSubCarrier DEFAULT_SUBCARRIER = RFIDSubCarrier.SC_ASK;
		internal const bool DEFAULT_FAST_DATA_RATE = true;

		// Configuration parameters
		private byte afi;
		private RFIDBusOperationMode busOperation;
		private bool trigger;
		private bool singleShot;
		private bool preload;
		private bool transmitSerial;
		private bool antiCollision;
		private bool afiMode;
		private bool switchingOutput;
		private RFIDBlockSize blockSize;
		private bool icode1;
		private bool st_M_Lri512;
		private bool tagit;
		private bool icode2;
		private bool infineonMyD;
		private bool em4135;
		private bool tagitHfi;
		private RFIDTriggerMode triggerMode;
		private RFIDSwitchingOutput switchingOutputMode;
		// ISO 15693
		private int transmissionPower;
		private byte networkAddress;
		private byte easLevel;
		private byte dataRate;
		private byte transpondersInRange;
		private bool fastCoding;
		private RFIDModulationIndex modulationIndex;
		private RFIDSubCarrier subCarrier;
		private bool fastDataRate;
		
		// Own parameters
		private RFIDScanner	rfidScanner;
		private SerialComm	port;
		private RFIDOperationMode	operationMode;
		private bool		readNormalMode;
		private byte		startAddressRead;
		private byte		numberBlocksRead;
		private byte		startAddressWrite;
		private byte		numberBlocksWrite;
		private UInt16		triggerPeriod;
		private UInt16		switchingOutputPeriod;
		private byte[]		dataToWrite;
		private byte[]		realDataToWrite;

		/// <summary>
		/// Creates the object with all parameters wit the default values.
		/// </summary>
		/// <param name="parent">The RFIDDevice who owns this property.</param>
		/// <param name="port">The serial port that it will be used to communicate with the hardware.</param>
		internal RFIDConfiguration (RFIDScanner parent, SerialComm port) {
			// Init runs first and does not touch rfidScanner or port, so it is safe before they
			// are assigned.
			Init();
			this.rfidScanner = parent;
			this.port = port;
		}	// End of Constructor

		/// <summary>
		/// AFI Address (when AFI Mode deactivated).
		/// </summary>
		public byte Afi {
			get {
				return afi;
			}
			set {
				afi = value;
			}
		}	// End of Afi


		
		/// <summary>
		/// Defines if the device is pulling of sending datas.
		/// </summary>
		public RFIDBusOperationMode BusOperation {
			get {
				return busOperation;
			}
			set {
				busOperation = value;
			}
		}	// End of BusOperation
		
		/// <summary>
		/// Refers to the operation mode.
		/// </summary>
		public RFIDOperationMode OperationMode {
			get {
				return operationMode;
			}
			set {
				// NOTE: We just store the operation mode. The actual configuration of the device
				//       depends on this and other options!
				operationMode = value;
			}
		}	// End of OperationMode
		
		/// <summary>
		/// Defines if the device will constantly operate or if it will be activated by an external
		/// event (trigger).
		/// </summary>
		public bool Trigger {
			get {
				return trigger;
			}
			set {
				trigger = value;
			}
		}	// End of Trigger
		
		/// <summary>
		/// Defines if it is allowed to detect/prepare more than one card at a time.
		/// </summary>
		public bool SingleShot {
			get {
				return singleShot;
			}
			set {
				singleShot = value;
			}
		}	// End of SingleShot
		
		/// <summary>
		/// Activate/deactivate the Preload mode. If you want to activate the preload option, first
		/// sets the AntiCollision property to false. Contrary, if you want to activate Anti-Collision, 
		/// first set the Prelode property to false.
		/// </summary>
		public bool Preload {
			get {
				return preload;
			}
			set {
				preload = value;
			}
		}	// End of Preload
		
		/// <summary>
		/// Defines if the scanner will transmit the data serially.
		/// </summary>
		public bool TransmitSerial {
			get {
				return transmitSerial;
			}
			set {
				transmitSerial = value;
			}
		}	// End of TransmitSerial

		/// <summary>
		/// Activate/Deactivate the Anti-Collision mode. Anti-Collision is provided for High Speed 
		/// Triggering. If you are reading only one tag at a time it is not recomended to use the
		/// anti-collision mode. This mode is only used when more than one tag is within distance
		/// and you want to read all of them.<br>
		/// If you want to activate the Anti-Collision option, first be sure that the 
		/// Preload property if set to false. Otherwise, you will receive an exception and the
		/// status of the scanner configuration will not be changed.
		/// </summary>
		public bool AntiCollision {
			get {
				return antiCollision;
			}
			set {
				antiCollision = value;
			}
		}	// End Property AntiCollision

		/// <summary>
		/// If set to true, the reader is awaiting that the content of AFI register is
		/// in accordance with the AFI number. When set to false, the reader reports tag
		/// even with different AFI numbers.
		/// </summary>
		public bool AfiMode {
			get {
				return afiMode;
			}
			set {
				afiMode = value;
			}
		}	// End Property AfiMode
		
		/// <summary>
		/// Refers to the output of the scanner. <br>
		/// If true, the label output will be switched permanent on (dependent on SwitchingOutputMode). 
		/// If, however, the label output of the device will be switched to off after the expiration of 
		/// the time-out SwitchingOutputPeriod. <br>
		/// In combination with a trigger event (see Trigger property), the processing of the 
		/// switching signal always refers to a detected transponder.
		/// </summary>
		public bool SwitchingOutput {
			get {
				return switchingOutput;
			}
			set {
				switchingOutput = value;
			}
		}	// End of SwitchingOutput
		
		/// <summary>
		/// Defines the block size.
		/// Select the manner in which the data blocks will be read 
		/// from the tag (Block Size 4 or 8 bytes). The method of sending the block size in the
		/// command-response frame is defined in the automatic read/write command (Automatic Read).
		/// </summary>
		public RFIDBlockSize BlockSize {
			get {
				return blockSize;
			}
			set {
				blockSize = value;
			}
		}	// End of BlockSize

		/// <summary>
		/// Enable/Disable SLI-ISO-ICode1.</br>You must activate at least one card type.<br>
		/// Above address 7 blocks (8 blocks for Tag-it™) can only be used in 8 bytes per block
		/// mode. So affected EEPROM or ROM memory is not guaranteed to be accessed with other btes
		/// per block mode.
		/// </summary>
		public bool Icode1 {
			get {
				return icode1;
			}
			set {
				icode1 = value;
			}
		}	// End of Icode1
		
		/// <summary>
		/// Enable/disable ST-M-Lri512.</br>You must activate at least one card type.
		/// </summary>
		public bool St_M_Lri512 {
			get {
				return st_M_Lri512;
			}
			set {
				st_M_Lri512 = value;
			}
		}	// End of St_M_Lri512
		
		/// <summary>
		/// Enable/disable Tag-it™.</br>You must activate at least one card type.</br>
		/// Above address 7 blocks (8 blocks for Tag-it™) can only be used in 8 bytes per block
		/// mode. So affected EEPROM or ROM memory is not guaranteed to be accessed with other btes
		/// per block mode.
		/// </summary>
		public bool Tagit{
			get {
				return tagit;
			}
			set {
				tagit = value;
			}
		}	// End of Tagit
		
		/// <summary>
		/// Enable/disable SLI-ISO-ICode2.</br>You must activate at least one card type.
		/// </summary>
		public bool Icode2 {
			get {
				return icode2;
			}
			set {
				icode2 = value;
			}
		}	// End of Icode2
		
		/// <summary>
		/// Enable/disable Infineon MyD.</br>You must activate at least one card type.
		/// NOTE: no details available
		/// </summary>
		public bool InfineonMyD {
			get {
				return infineonMyD;
			}
			set {
				infineonMyD = value;
			}
		}	// End of InfineonMyD
		
		/// <summary>
		/// Enable/disable EM Micro Em4135.</br>You must activate at least one card type.
		/// NOTE: no details available
		/// </summary>
		public bool Em4135 {
			get {
				return em4135;
			}
			set {
				em4135 = value;
			}
		}	// End of Em4135
		
		/// <summary>
		/// Enable/disable Tag-it HFI.</br>You must activate at least one card type.
		/// NOTE: no details available
		/// </summary>
		public bool TagitHfi {
			get {
				return tagitHfi;
			}
			set {
				tagitHfi = value;
			}
		}	// End of TagitHfi
		
		/// <summary>
		/// Defines what will have the input to act in the trigger of the scanner (rising, trailing,
		/// high-level sensitive or anti-collision.<br>
		/// This property makes sense only in the trigger mode, that is, with Trigger property set
		/// to true (the scanner will only read the tags when triggered from an external event).
		/// </summary>
		public RFIDTriggerMode TriggerMode {
			get {
				return triggerMode;
			}
			set {
				triggerMode = value;
			}
		}	// End of TriggerMode
		
		/// <summary>
		/// Defines the signal or event that the output will generate.<br>
		/// This property makes sense only in the trigger mode, that is, with Trigger property set
		/// to true (the scanner will only read the tags when triggered from an external event).
		/// </summary>
		public RFIDSwitchingOutput SwitchingOutputMode {
			get {
				return switchingOutputMode;
			}
			set {
				switchingOutputMode = value;
			}
		}	// End of SwitchingOutputMode

		/// <summary>
		/// Transmission power. Only RDL210 device.
		/// </summary>
		public Int32 TransmissionPower {
			get {
				return transmissionPower;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_TRANSMISSION);
				
				// The transmissin power are in multiple of .25W
				Int32 interval = value - value % 250;
				if (interval < 500 || interval > 10000)
					throw new RFIDException(RFIDException.VALUE_BETWEEN_500_10000);
				transmissionPower = interval;
			}
		}	// End of TransmissionPower

		/// <summary>
		/// Controls the network address.
		/// </summary>
		public byte NetworkAddress {
			get {
				return networkAddress;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_NETWORK_ADDRESS);
				
				networkAddress = value;
			}
		}	// End of NetworkAddress

		/// <summary>
		/// Controls the EAS level.
		/// </summary>
		public byte EasLevel {
			get {
				return easLevel;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_EAS);
				
				easLevel = value;
			}
		}	// End of EasLevel
		
		/// <summary>
		/// Controls the data rate at the air interface.
		/// </summary>
		public byte DataRate {
			get {
				return dataRate;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_DATA_RATE);
				
				dataRate = value;
			}
		}	// End of DataRate
		
		/// <summary>
		/// Controls the number of transponders in range.<br>
		/// This indicates how many transponders can be simultaneously 
		/// processed in the antenna field of the reader head.
		/// </summary>
		public byte TranspondersInRange {
			get {
				return transpondersInRange;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_NUMBER_TRANSPONDERS);
				
				// It just can be one of these options
				if (value == 1 || value == 2 || value == 4 || value == 8 || value == 16 || value == 32 ||
					value == 64 || value == 128)
					transpondersInRange = value;
				else
					throw new RFIDException(RFIDException.VALUE_BETWEEN_1_128);
			}
		}	// End of TranspondersInRange
		
		/// <summary>
		/// Controls the fast coding of data.
		/// </summary>
		public bool FastCoding {
			get {
				return fastCoding;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_CONDING_DATA);

				fastCoding = value;
			}
		}	// End of FastCoding
		
		/// <summary>
		/// Controls the coding of data.
		/// </summary>
		public RFIDModulationIndex ModulationIndex {
			get {
				return modulationIndex;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_MODULATION);

				modulationIndex = value;
			}
		}	// End of ModulationIndex
		
		/// <summary>
		/// Controls the sub-carrier at the air interface.
		/// </summary>
		public RFIDSubCarrier SubCarrier {
			get {
				return subCarrier;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_SUBCARRIER);
				
				subCarrier = value;
			}
		}	// End of SubCarrier
		
		/// <summary>
		/// Controls the datarate at the air interface.
		/// </summary>
		public bool FastDataRate {
			get {
				return fastDataRate;
			}
			set {
				// Checks if we are with the RDL210 device
				if (rfidScanner.DeviceType != RFIDDeviceType.DT_RDL_210)
					throw new RFIDException(RFIDException.CHANGING_FAST_DATA_RATE);

				fastDataRate = value;
			}
		}	// End of FastDataRate
		
		/// <summary>
		/// Read single instruction (normal mode) when set to true. Applicable for  
		/// 'post-standard' tag (read single block instruction) and ST-M-Lri512 tag
		/// (no security). 
		/// </summary>
		public bool ReadNormalMode {
			get {
				return readNormalMode;
			}
			set {
				readNormalMode = value;
			}
		}	// End of ReadNormalMode
		
		/// <summary>
		/// First block address to be read after action is detected for automatic read
		/// (AP3/255 ),
		/// first block address  AP (0-255; default = 0). 
		/// Note: When block size = 8 bytes (0-31) and tag type = Tag-it HF-I Plus or Icode2 (0-79). 
		/// </summary>
		public byte StartAddressRead {
			get {
				return startAddressRead;
			}
			set {
				startAddressRead = value;
			}
		}	// End of StartAddressRead
		
		/// <summary>
		/// Number of block addresses to be read (AP1/255), default = 01, 255 = all. One block may 
		/// only be read when the first read block address is >0. 
		/// </summary>
		public byte NumberBlocksRead {
			get {
				return numberBlocksRead;
			}
			set {
				numberBlocksRead = value;
			}
		}	// End of NumberBlocksRead
		
		/// <summary>
		/// First block address to be written after action is detected in the scanner field
		/// for automatic write (AP3/255),
		/// first block address AP (0-255; default = 5). 
		/// Block address 0 will lead to tag type detection only.
		/// Note: When block size = 8 bytes (0-31) and tag type = Tag-it HF-I Plus or Icode2 (0-79). 
		/// </summary>
		public byte StartAddressWrite {
			get {
				return startAddressWrite;
			}
			set {
				startAddressWrite = value;
			}
		}	// End of StartAddressWrite
		
		/// <summary>
		/// Number of block addresses to be written Default = 01.
		/// Intended as a response to RDL/LRM 240/250 commands - no SL-tags allowed. 
		/// </summary>
		public byte NumberBlocksWrite {
			get {
				return numberBlocksWrite;
			}
			set {
				numberBlocksWrite = value;
			}
		}	// End of NumberBlocksWrite
		
		/// <summary>
		/// Length of the switching signal in trigger mode. Scale: transmission of the
		/// period and multiplication with 100 ms. Values 0002Ä0096.
		/// x=1:(1 x 100 ms), x=6:(6 x 100 ms=0, 6 s). 
		/// Note: The shown hexadecimal values are examples only. If value is blank,
		/// default value applies. This command can be followed by a command response frame.
		/// </summary>
		public UInt16 TriggerPeriod {
			get {
				return triggerPeriod;
			}
			set {
				triggerPeriod = value;
			}
		}	// End of TriggerPeriod
		
		/// <summary>
		/// Length of the switching signal for targeted switching (see parameter
		/// 'Signal duration of switching output') after a trigger is detected
		/// (Trigger operation only). Default = 300 (*100 ms). Range = 0002-0096.
		/// Transmission of the period, then multiply by 100 ms. 
		/// Above address 7 blocks (8 blocks for Tag-it
		/// HFI>) can only be used in 8 bytes per block mode. So affected EEPROM
		/// or ROM memory is not guaranteed to be accessed with other bytes per block mode. 
		/// </summary>
		public UInt16 SwitchingOutputPeriod {
			get {
				return switchingOutputPeriod;
			}
			set {
				switchingOutputPeriod = value;
			}
		}	// End of SwitchingOutputPeriod
		
		/// <summary>
		/// Block data of automatic write process.<br>
		/// Whenever the block length is shorter than the maximum of 72 bytes a shorter 
		/// array must be set.<br>
		/// IMPORTANT: The first byte will be at the address defined with 
		/// RFIDConfigurationStartAddressWrite property.
		/// </summary>
		public byte[] DataToWrite {
			get {
				return realDataToWrite;
			}
			set {
				// A null value is ignored and the previous data stays.
				if (value != null) {
					// Checks if it is possible to set the data
					if (value.Length > DEFAULT_DATA_TO_WRITE_SIZE)
						throw new RFIDException(RFIDException.AMMOUNT_DATA + DEFAULT_DATA_TO_WRITE_SIZE + " bytes!");
						
					// Input is copied into the fixed 72-byte buffer, which is what the getter
					// returns and what goes into the frame. When the input is shorter, bytes past
					// its length keep their earlier content.
					dataToWrite = value;
					for (int i = 0; i < dataToWrite.Length; ++i)
						realDataToWrite[i] = dataToWrite[i];
				}
			}
		}	// End of DataToWrite

		/// <summary>
		/// Read the configuration of the device.<br>
		/// This method only sends the command and returns; the configuration is
		/// received afterwards from the device.
		/// </summary>
		public void Read() {
			// Checks if the device is online
			if (!rfidScanner.Online)
				throw new RFIDException(RFIDException.DEVICE_NOT_CONNECTED);
			
			// Checks if the device is already busy
			if (rfidScanner.Locked)
				throw new RFIDException(RFIDException.DEVICE_BUSY);

			// The port stays locked only while the command is built and sent. The reply is handled
			// elsewhere after this returns, and finally always releases the lock, even when
			// sending throws.
			port.Locked = true;
			try {
				try {
					// Send the command
					port.WriteDebugLine("send ReadAllConfiguration() command");
					CommandBuilder cmd = new CommandBuilder(CommandType.CONFIGUREREADER, rfidScanner.BusAddress, rfidScanner.HostAddress);
					cmd.ConfigOpcode = 65;	// read configuration
					byte[] b;
					cmd.GetCommand(out b, null);
					// Unlike a reset, the reply to a read is not ignored.
					port.IgnoreCEFrame = false;
					port.Send(b);
				}
				catch (Exception) {
					port.WriteDebugLine("failed on sending ReadAllConfiguration() command");
					// Probably the device stopped to respond/responded with a wrong frame
					throw(new RFIDException(RFIDException.UNABLE_SEND_COMMAND));
				} // End of catch	
			}
			finally {
				port.Locked = false;
			}
		}	// End of Read
		
		/// <summary>
		/// Sets the configuration of device. After this method we have to wait some time before the device
		/// does the reset.
		/// </summary>
		public void Write() {
			// Checks if the device is online
			if (!rfidScanner.Online)
				throw new RFIDException(RFIDException.DEVICE_NOT_CONNECTED);
			
			// Checks if the device is already busy
			if (rfidScanner.Locked)
				throw new RFIDException(RFIDException.DEVICE_BUSY);

			// Switching permanent output (SingleShot = false) and trigger: NOT allowed.
			if (trigger && !singleShot)
				throw new RFIDException(RFIDException.TRIGGER_PERMANENT_OUTPUT);
		
			// Anti-collision AND preload: NOT allowed.
			if (antiCollision && preload)
				throw new RFIDException(RFIDException.ANTICOLLISION_PRELOAD);

			// Anti-collision AND trigger mode different from Anti-collision: NOT allowed.
			if (antiCollision && trigger && (triggerMode != RFIDTriggerMode.TM_ANTICOLLISION))
				throw new RFIDException(RFIDException.ANTICOL_TRIG_NOT_ANTICOL);

			// Anti-collision NOT set AND trigger mode to Anti-collision: NOT allowed.
			if (!antiCollision && trigger && (triggerMode == RFIDTriggerMode.TM_ANTICOLLISION))
				throw new RFIDException(RFIDException.ANTICOL_NOT_TRIG_ANTICOL);

			port.Locked = true;
			try {
				byte[] data;
				try {
					// Send the command
					port.WriteDebugLine("send WriteAllConfiguration() command");

					// Create the frame with the configuration
					if (rfidScanner.DeviceType == RFIDDeviceType.DT_RDL_210)
						data = new byte[103];
					else
						data = new byte[88];
					BuildConfiguration(ref data);

					// Send command
					CommandBuilder cmd = new CommandBuilder(CommandType.CONFIGUREREADER, rfidScanner.BusAddress, rfidScanner.HostAddress);
					cmd.ConfigOpcode = 56;	// write configuration
					// The device type is passed on, because the frame length depends on it.
					cmd.DeviceType = rfidScanner.DeviceType;
					byte[] b;
					cmd.GetCommand(out b, data);
					port.IgnoreCEFrame = false;
					port.Send(b);
				}
				catch (Exception) {
					port.WriteDebugLine("failed on sending WriteAllConfiguration() command");
					data = null;
					// Probably the device stopped to respond/responded with a wrong frame
					throw(new RFIDException(RFIDException.UNABLE_SEND_COMMAND));
				} // End of catch	
			}
			finally {
				port.Locked = false;
			}
		}	// End of Write
		
		/// <summary>
		/// Resets the configuration of the device.
		/// </summary>
		public void ResetToDefault() {
			// Checks if the device is online
			if (!rfidScanner.Online)
				throw new RFIDException(RFIDException.DEVICE_NOT_CONNECTED);
			
			// Checks if the device is already busy
			if (rfidScanner.Locked)
				throw new RFIDException(RFIDException.DEVICE_BUSY);

			port.Locked = true;
			try {
				try {
					// Send the command
					port.WriteDebugLine("send ResetConfiguration() command");
					CommandBuilder cmd = new CommandBuilder(CommandType.CONFIGUREREADER, rfidScanner.BusAddress, rfidScanner.HostAddress);
					cmd.ConfigOpcode = 62;	// reset configuration
					byte[] b;
					cmd.GetCommand(out b, null);
					// Before the reset is sent, the port is told to ignore the reply frame and to
					// expect a configuration reset.
					port.IgnoreCEFrame = true;
					port.ResetConfiguration = true;
					port.Send(b);
				}
				catch (Exception) {
					// When sending fails, both flags are restored so later replies are handled
					// normally.
					port.IgnoreCEFrame = false;
					port.WriteDebugLine("failed on sending ResetConfiguration() command");
					port.ResetConfiguration = false;
					// Probably the device stopped to respond/responded with a wrong frame
					throw(new RFIDException(RFIDException.UNABLE_SEND_COMMAND));
				} // End of catch	
			}
			finally {
				port.Locked = false;
			}
		}	// End of ResetToDefault

		// Assigns the default values to the parameters
		private void Init() {
			afi = DEFAULT_AFI_ADDRESS;
			busOperation = RFIDBusOperationMode.REPORT;
			operationMode = RFIDOperationMode.READ;
			trigger = false;
			singleShot = true;
			preload = false;
			transmitSerial = true;
			antiCollision = false;
			afiMode = false;
			switchingOutput = false;
			blockSize = RFIDBlockSize.BS_4;
			icode1 = true;
			st_M_Lri512 = false;
			tagit = false;
			icode2 = true;
			infineonMyD = false;
			em4135 = false;
			tagitHfi = false;
			triggerMode = RFIDTriggerMode.TM_HIGHLEVEL;
			switchingOutputMode = RFIDSwitchingOutput.SO_RSOL;
			triggerPeriod = DEFAULT_TRIGGER_PERIOD;
			switchingOutputPeriod = DEFAULT_SWITCHING_PERIOD;
			// Frame byte 10 is 0x40 while this is true.
			readNormalMode = true;	// NOTE: This must not be changed!!!
			startAddressRead = DEFAULT_START_ADDRESS_READ;
			// Start address 0 and one block are the automatic-read defaults placed in frame bytes
			// 11 and 12.
			numberBlocksRead = DEFAULT_NUMBER_BLOCKS_READ;
			startAddressWrite = DEFAULT_START_ADDRESS_WRITE;
			numberBlocksWrite = DEFAULT_NUMBER_BLOCKS_WRITE;
			// Both buffers are always 72 bytes, the maximum the frame can carry.
			dataToWrite = new byte[DEFAULT_DATA_TO_WRITE_SIZE];
			realDataToWrite = new byte[DEFAULT_DATA_TO_WRITE_SIZE];
			transmissionPower = DEFAULT_TRANSMISSION_POWER;
			networkAddress = DEFAULT_NETWORK_ADRESS;
			easLevel = DEFAULT_EASLEVEL;
			dataRate = DEFAULT_DATA_RATE;
			transpondersInRange = DEFAULT_TRANSPONDERS_IN_RANGE;
			fastCoding = DEFAULT_FASTCODING;
			modulationIndex = DEFAULT_MODULATION_INDEX;
			subCarrier = DEFAULT_SUBCARRIER;
			fastDataRate = DEFAULT_FAST_DATA_RATE;			
		}	// End of Init
		
		// Create the configuration frame
		private void BuildConfiguration(ref byte[] data) {
			// The step order does not matter, because each step writes its own fixed indexes. Byte
			// 4 is never written and stays 0 from the fresh array.
			data[0] = this.afi;
			ConfigRegister1(ref data);
			ConfigRegister2(ref data);
			ConfigTagType(ref data);
			ConfigSwitchingTrigger(ref data);
			ConfigTriggerPeriod(ref data);
			ConfigSwitchingOutputPeriod(ref data);
			ConfigReadAutomatically(ref data);
			ConfigWriteAutomatically(ref data);
			ConfigDataToWrite(ref data);

			// Checks if we are using the RDL210 device
			if (rfidScanner.DeviceType == RFIDDeviceType.DT_RDL_210) {
				// The device takes power in 0.25 W steps, so milliwatts become a step count. For
				// example, 4000 mW becomes 16 and 10000 mW becomes 40. The TransmissionPower
				// setter keeps this within 2..40, so the byte cannot overflow.
				data[96] = (byte) (this.transmissionPower / 1000d / 0.25);
				data[97] = this.networkAddress;
				data[98] = this.easLevel;
				data[99] = this.dataRate;
				data[100] = this.transpondersInRange;
				ConfigISO15693(ref data);
			}
		}	// End of BuildConfiguration
		
		// Configures the first register
		private void ConfigRegister1(ref byte[] data) {
			// Bit 0x01 is set for both READ and BUFFERED_READ. Any other operation mode leaves it
			// clear.
			byte b = 0;
			if ((operationMode == RFIDOperationMode.READ) || (operationMode == RFIDOperationMode.BUFFERED_READ))
				b |= 0x01;
			// Bit 0x08 is set only for REPORT, so any other bus mode sends 0.
			if (busOperation == RFIDBusOperationMode.REPORT)
				b |= 0x08;
			if (trigger)
				b |= 0x10;
			if (singleShot)
				b |= 0x20;
			if (preload)
				b |= 0x40;
			data[1] = b;
		}	// End of ConfigRegister1
		
		// Configures the second register
		private void ConfigRegister2(ref byte[] data) {
			byte b = 0;
			if (transmitSerial)
				b |= 0x01;
			if (antiCollision)
				b |= 0x02;
			if (afiMode)
				b |= 0x08;
			if (switchingOutput)
				b |= 0x10;
			// Bit 0x20 marks 8-byte blocks. Any other block size leaves it clear.
			if (blockSize == RFIDBlockSize.BS_8)
				b |= 0x20;
			data[2] = b;
		}	// End of ConfigRegister2
		
		// Configures the tag types
		private void ConfigTagType(ref byte[] data) {
			// Bit 0x01 is never set. With every tag type disabled this byte is 0, and nothing here
			// rejects that.
			byte b = 0;
			if (icode1)
				b |= (byte)TagTypeHigh.ICODE1;
			if (st_M_Lri512)
				b |= (byte)TagTypeHigh.ST_M_LRI512;
			if (tagit)
				b |= (byte)TagTypeHigh.TAGIT;
			if (icode2)
				b |= (byte)TagTypeHigh.ICODE2_SLI;
			if (infineonMyD)
				b |= (byte)TagTypeHigh.INFINEON_MY_D;
			if (em4135)
				b |= (byte)TagTypeHigh.EM4135;
			if (tagitHfi)
				b |= (byte)TagTypeHigh.TAGIT_HFI;
			data[3] = b;
		}	// End of ConfigTagType
		
		// Configures the switching and trigger modes
		private void ConfigSwitchingTrigger(ref byte[] data) {
			byte b = 0;
			// TM_HIGHLEVEL, the default, has no case and so contributes 0 to the low two bits.
			switch (triggerMode) {
				case RFIDTriggerMode.TM_RISINGEDGE:
					b |= (byte)SwitchingOutputTriggerMode.RISINGEDGE;
					break;
				case RFIDTriggerMode.TM_TRAILINGEDGE:
					b |= (byte)SwitchingOutputTriggerMode.TRAILINGEDGE;
					break;
				case RFIDTriggerMode.TM_ANTICOLLISION:
					b |= (byte)SwitchingOutputTriggerMode.ANTICOLLISION;
					break;
			}	// End of switch
			// SO_RSOL, the default, has no case and contributes 0. SO_NROH's 0x28 combines the
			// 0x08 and 0x20 bits used by the other two.
			switch (switchingOutputMode) {
				case RFIDSwitchingOutput.SO_NROL:
					b |= (byte)SwitchingOutputTriggerMode.NROL;
					break;
				case RFIDSwitchingOutput.SO_RSOH:
					b |= (byte)SwitchingOutputTriggerMode.RSOH;
					break;
				case RFIDSwitchingOutput.SO_NROH:
					b |= (byte)SwitchingOutputTriggerMode.NROH;
					break;
			}	// End of switch
			data[5] = b;
		}	// End of ConfigSwitchingTrigger
		
		// Configures the trigger period
		private void ConfigTriggerPeriod(ref byte[] data) {
			// High byte first. For example, the default of 300 is sent as 0x01, 0x2C.
			data[6] = (byte) (triggerPeriod >> 8);
			data[7] = (byte) triggerPeriod;
		}	// End of ConfigTriggerPeriod
		
		// Configures the switching output period
		private void ConfigSwitchingOutputPeriod(ref byte[] data) {
			// Same big-endian order as the trigger period, so 300 is sent as 0x01, 0x2C.
			data[8] = (byte) (switchingOutputPeriod >> 8);
			data[9] = (byte) (switchingOutputPeriod);
		}	// End of ConfigSwitchingOutputPeriod
		
		// Configures the automatic read
		private void ConfigReadAutomatically(ref byte[] data) {
			// Read configuration
			if (readNormalMode)
				data[10] = 0x40;
			else
				data[10] = 0x00;
			data[11] = this.startAddressRead;
			data[12] = this.numberBlocksRead;
		}	// End of ConfigReadAutomatically
		
		// Configures the automatic write
		private void ConfigWriteAutomatically(ref byte[] data) {
			// Write configuration
			data[13] = 0;
			data[14] = this.startAddressWrite;
			data[15] = this.numberBlocksWrite;
		}	// End of ConfigWriteAutomatically
		
		// Configures the data to write automatically
		// NOTE: The first block will be at the address defined in BlockAddress3
		private void ConfigDataToWrite(ref byte[]data) {
			// The 72 data bytes fill frame bytes 16..87. That is exactly the end of the 88-byte
			// frame, and in the 103-byte frame it stops just before the device-specific bytes at
			// 96.
			for (int i = 0; i < realDataToWrite.Length; ++i)
				data[16 + i] = this.realDataToWrite[i];
		}	// End of ConfigDataToWrite

		// Just optionals
		private void ConfigISO15693(ref byte[] data) {
			byte b = 0;
			if (fastCoding)
				b |= 0x01;
			// Each flag is a single bit. Any modulation index or subcarrier other than the listed
			// one leaves its bit clear.
			if (modulationIndex == RFIDModulationIndex.MI_10)
				b |= 0x02;
			if (subCarrier == RFIDSubCarrier.SC_ASK)
				b |= 0x04;
			if (fastDataRate)
				b |= 0x08;

			// Written only for the 103-byte frame, because BuildConfiguration calls this only for
			// the RDL210.
			data[102] = b;
		}	// End of ConfigISO15693
		
	}	// End of Class RFIDConfiguration
}	// End of Namespace
