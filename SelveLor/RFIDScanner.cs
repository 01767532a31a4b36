using System;
using System.Collections;
using PDACommon;
using System.Runtime.CompilerServices;

namespace SelveLor
{
	/// <summary>
	/// This is the main class of the rfx10api assembly.
	/// It provides all necessary functions for communication with an identification system of the RF x10 series.
	/// </summary>
	public sealed class RFIDScanner
	{

		#region Delegates
		public delegate void OnVersionInfoEventHandler();
		public delegate void OnTimingInfoEventHandler(ushort maxPoll, ushort minBreak, ushort maxDelay);
		public delegate void OnInfoEventHandler();
	
		public delegate void OnChangedEventHandler();
		public delegate void OnTransponderRespondsEventHandler(RFIDTransponder newTransponder);
		public delegate void OnHardwareErrorEventHandler(RFIDError error);
		public delegate void OnTransponderReadEventHandler(RFIDTransponder newTransponder, byte[] dataRead);
		public delegate void OnTransponderWriteEventHandler();
		#endregion

		#region Events

		#region Response Events
		public event OnVersionInfoEventHandler OnVersionInfo;
		public event OnTimingInfoEventHandler OnTimingInfo;
		public event OnInfoEventHandler OnPollingInfo;
		public event OnChangedEventHandler OnAddressChanged;
		public event OnChangedEventHandler OnBaudrateChanged;
		public event OnChangedEventHandler OnAntennaRangeChanged;
		public event OnTransponderRespondsEventHandler OnTransponderResponds;
		public event OnHardwareErrorEventHandler OnHardwareError;
		public event OnTransponderReadEventHandler	OnTransponderRead;
		public event OnTransponderWriteEventHandler OnTransponderWrite;	
		#endregion

		#region Event Notifications
		public event OnInfoEventHandler OnPowerOn;
		public event OnInfoEventHandler OnConnected;
		public event OnInfoEventHandler OnReseted;
		public event OnInfoEventHandler OnDisconnected;
		public event OnInfoEventHandler OnReadConfiguration;
		public event OnInfoEventHandler OnWriteConfiguration;
		public event OnInfoEventHandler OnResetConfiguration;
		#endregion

		#endregion
	
		#region Internal variables and constants

		private const int DEFAULT_PORT = 1;							// decault comm port
		private const RFIDBaudRates DEFAULT_BAUDRATE = RFIDBaudRates.BD_9600;	// default baudrate
		private const byte DEFAULT_SCANNER_ADDRESS = 0x3F;			// default scanner address
		private const byte DEFAULT_HOST_ADDRESS = 0x11;				// default host (DPR 31 ) address
		private const uint RXBUFFERSIZE = 0xFF; // 255

		private const uint WAITSTATEREADINESS = 5000;				// timeout in milliseconds to check if the reader is ready after it has been powered up
		private const uint WAITHARDWARE = 500;						// wait until hardware gets ready

		private const string REGKEY_VALUE = "Registration Code";
		private const string REGKEY_COMPANY_PRODUCT = @"SOFTWARE\belrorel MeldaRix\RF x10 Software Package";
		internal const string ERR_LICENSE = "This is a demo license. It is for testing purpose only. Please register your RF x10 software!";
		#region variables used to identify the available devices and the hardware version
		private int comPort;							// number of the comm port which the device is connected to
		private RFIDBaudRates baudRate;					// the supported baudrate of the device
		private byte busAddress;						// the current bus address of the device
		private byte hostAddress;						// the host (DPR 31 ) address of the device
		private RFIDVersion hardwareVersion;			// hardware version of the device
		private RFIDVersion softwareVersion;			// software version of the device
		private RFIDDeviceType deviceType;				// device type
		private byte[] scannerSerial;					// the scanner serial number
		private bool online;							// indicates whether the device is connected or not
		#endregion
		#region variables for transponder handling and configuration
		private ArrayList listTransponders;					// list of transponders which are in range of the device
		private ArrayList listTranspondersSync;				// synchronized list of transponders which are in range of the device
		private RFIDConfiguration scannerConfig;
		#endregion
		#region varaibles for communication with the device
		private SerialComm port;						// the port which supports serial communication
		private byte[] rxBuffer;						// the receive buffer used for incomming messages
		private uint rxIndex;							// the current receive index
		#endregion
		#region additional variables
		private bool first;
		private bool stateReadiness;
		private byte tmpBusAddress;						// temporary buds address
		private RFIDBaudRates tmpBaudRate;				// temporary baudrate
		private bool bReset;								// indicates whether a reset has been sent
		private bool maybeUnplugged;
		private bool debugInfo;
		private bool receiveVersRequest = false;
		private bool firstVersReq;
		#endregion
		#endregion

		/// <summary>
		/// Constructor of the class RFIDScanner. Sets some default values and instances port and config object.
		/// </summary>
		public RFIDScanner()
		{
			comPort = RFIDScanner.DEFAULT_PORT;						// default port is COM1:
			baudRate = RFIDScanner.DEFAULT_BAUDRATE;				// default baudrate is (9600 Baud)

			busAddress = RFIDScanner.DEFAULT_SCANNER_ADDRESS;		// default PDR 31 (rf x10) bus address is (0x3F)
			hostAddress = RFIDScanner.DEFAULT_HOST_ADDRESS;		// default DPR 31(rf x10) host address is (0x11)

			scannerSerial = new byte[4];
			deviceType = RFIDDeviceType.DT_UNKNOWN;
			softwareVersion = new RFIDVersion(-1, -1);
			hardwareVersion = new RFIDVersion(-1, -1);

			online = false;
			
			port = new SerialComm();							// create an instance of the port

			listTransponders = new ArrayList();						// create an instance of the  list
			listTranspondersSync = ArrayList.Synchronized(listTransponders);

			scannerConfig = new RFIDConfiguration(this, port);		// create an instance of device configuration

			rxBuffer = new byte[RXBUFFERSIZE];

			rxIndex = 0;

			first = true;
			stateReadiness = false;
			bReset = false;
			tmpBusAddress = busAddress;

			debugInfo = false;
			firstVersReq = true;
			port.DataReceived +=new SelveLor.SerialComm.CommEventRx(port_DataReceived);
			port.OnError += new SelveLor.SerialComm.CommErrorEvent(port_OnError);
		}


		#region Propeties
		/// <summary>
		/// Gets a value indicating the number of the active port.
		/// </summary>
		public int ComPort
		{
			get{	return comPort;	}
			set
			{
				if (!online)
				{
					comPort = value;
				}
			}
		}	// port

		/// <summary>
		/// Gets/Sets a value indicating the current baudrate to communicate with the device. The default value is 9600 Baud.
		/// </summary>
		public RFIDBaudRates BaudRate
		{
			get{	return baudRate;}
			set
			{
				if(!online)
				{
					baudRate =  value;
				}
			}
		}	// BaudRate

		/// <summary>
		/// Gets a value indicating the bus address of the RF x10 series. The default value is 0x3F.
		/// </summary>
		public byte BusAddress
		{
			get{	return busAddress;}
		}	// BusAddress

		/// <summary>
		/// Gets a value indicating the host address. The default value is 0x11 (DPR 31).
		/// </summary>
		public byte HostAddress
		{
			get{	return hostAddress; }
		}	// HostAddress

		/// <summary>
		/// Gets a value indicating the hardware version of the device.
		/// </summary>
		public RFIDVersion HardwareVersion
		{
			get{	return hardwareVersion;	}
		}	// HardwareVersion

		/// <summary>
		/// Gets a value indicating the software version of the device.
		/// </summary>
		public RFIDVersion SoftwareVersion
		{
			get{	return softwareVersion;	}
		}	// SoftwareVerion

		/// <summary>
		/// Gets a value indicating the device type.
		/// </summary>
		public RFIDDeviceType DeviceType
		{
			get{	return deviceType;		}
		}	// DeviceType	

		/// <summary>
		/// Gets a value indicating the serial number of the device.
		/// </summary>
		public byte[] ScannerSerial
		{
			get{	return scannerSerial;	}
		}	// ScannerSerial

		/// <summary>
		/// Gets a value indicating whether the device is online or offline.
		/// </summary>
		public bool Online
		{
			get{	return online;	}
		}	// Online

		/// <summary>
		/// Gets a value indicating whether the device is operated or not.
		/// </summary>
		public bool Locked
		{
			get{	return port.Locked;		}	// locked by default, is unlocked after a successful connect 
		}	// Locked

		/// <summary>
		/// Gets a value indicating a list of transponders reachable by the device's transmission range.
		/// </summary>
		public ArrayList Transponders
		{
			get{	return listTranspondersSync;	}
		}	// Transponders

		/// <summary>
		/// Gets a value indicating the current device configuration.
		/// </summary>
		public RFIDConfiguration Config
		{
			get{	return scannerConfig;	}
		}	// Config

		#endregion	// Properties

        #region Connect, Disconnect, Reset, VersionRequest, TimingRequest, PollingRequest, InventoryRequest

		/// <summary>
		/// Establish the serial communication.
		/// </summary>
		/// <param name="debugInfo">True if debug messages are to be passed up.<BR/>
		/// False if debug messages are NOT to be passed up.</param>
		public void Connect( bool debugInfo)
		{

			if ( debugInfo && port.CreateLogFile() )
			{
				this.debugInfo = true;
			}
			
			this.Connect();
		}	// Connect (bool debugInfo )



		/// <summary>
		/// Establish the serial communication. It sends a SWR after it is detected that
		/// the hardware is ready. Automatically it requests a version info to identify the device.
		/// </summary>
		public void Connect()
		{
            // give in to licensing
            new PDAProtection.License();
            
			RFIDScanner.ReadLicenseValue();

			if (online)
			{
				throw new RFIDException("Device is already connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.WriteDebugLine("connecting ...");

			port.WriteDebugLine(string.Format("attempt to open COM{0}: port", comPort));
			// Lets Disconnect run even though online is not yet true, so a half-open connection
			// can still be torn down.
			maybeUnplugged = true;
			// Held locked for the whole handshake so that public commands are rejected until it
			// ends.
			port.Locked = true;
			port.IgnoreCEFrame = true;

			string commName = string.Format("COM{0}:", comPort);
			port.CommName = commName;

			// The local port must match the speed the reader is expected to use before the port is
			// opened.
			SetBaudRate(this.baudRate);

			if (port.Open() == false)
			{
				// Port not open, set flags then bail out
				port.Locked = false;
				port.WriteDebugLine(string.Format("open COM{0}: port failed", comPort));
				if (debugInfo)
				{
					port.CloseLogFile();
					debugInfo = false;
				}
				throw new RFIDException(string.Format("Unable to open {0} port!", commName));
			}

			// send the power up signal
			port.WriteDebugLine("send the power up signal");
			if (port.Online)
			{
				if (port.RTSavailable)
				{
					try
					{
						// RTS powers the reader; there is no other power-up path, so a port
						// without RTS fails.
						port.RTS = true;
					}
					catch (CommPortException)
					{
						port.Locked = false;
						port.Close();
						port.WriteDebugLine("failed to power up the device, the port is closing");
						throw new RFIDException("Device not found!");
					}
				}
				else
				{
					port.Locked = false;
					port.Close();
					port.WriteDebugLine("RTS not available , failed to power up the device, the port is closing");
					throw new RFIDException("Device not found!");
				}
			}
			else
			{
				port.WriteDebugLine("port not online, failed to power up the device, the port is closing");
				port.Locked = false;
				throw new RFIDException("Device not found!");
			}

			// send a VersionRequest command (it will help to ensure that the device is in ready state )
			// 
			int now;
			// This busy-wait polls receiveVersRequest, which is set on the receive path; up to 10
			// requests are sent, each waited on for 300 ms, so there is about 3 s in total before
			// giving up.
			int start = System.Environment.TickCount;
			receiveVersRequest = false;
			int count = 0;
			do{
				count++;
				try
				{
					port.WriteDebugLine("send VersionRequest() command");
					// Sent to bus address 0 with firstVersReq set, so the reader's actual bus
					// address is learned from the answer rather than assumed.
					CommandBuilder _command = new CommandBuilder(CommandType.VERSIONREQUEST, 0, hostAddress);
					firstVersReq = true;
					byte[] buffRqt;
					_command.GetCommand(out buffRqt);
					port.Send(buffRqt);
				}
				catch (Exception)
				{
					if (port.Online)
					{
						if (port.RTSavailable)
						{
							try
							{
								port.RTS = false;
							}
							catch (CommPortException)
							{
								port.WriteDebugLine("failed on sending VersionRequest() command, port is closing");
								port.Locked = false;
								port.Close();
								throw new RFIDException("Device not found!");
							}
						}
						else
						{
							port.WriteDebugLine("RTS not available, failed on sending VersionRequest() command, port is closing");
							port.Locked = false;
							port.Close();
							throw new RFIDException("Device not found!");
						}
					}
					else
					{
						port.WriteDebugLine("port not online, failed on sending VersionRequest() command, port is closing");
					}

					port.WriteDebugLine("unknown reason, failed on sending VersionRequest() command, port is closing");
					port.Close();
					port.Locked = false;
					throw new RFIDException("Device not found!");
				}

				start = System.Environment.TickCount;
				do
				{
					now = System.Environment.TickCount;
					// TickCount wraps around; when it goes backwards, the start is rebased so that
					// the difference never goes negative and the wait cannot hang.
					if(now<start)
					{
						start = now;
					}
				}
				while ( (now - start) < 300 && !receiveVersRequest);
			
			}while(count<10 && !receiveVersRequest);
			


			if (!receiveVersRequest )
			{
				port.WriteDebugLine("VersionRequest() answer not received, the port is closing");
				port.Close();
				port.Locked = false;
				receiveVersRequest = false;
				throw new RFIDException("Device not found!");
			}
			// Cleared so that a later stray version answer does not look like a pending success.
			receiveVersRequest = false;
			port.WriteDebugLine( string.Format("VersionRequest() answer received in {0} loops", count) );
 
			
			// Read all configuation data from the reader to make current configuration available to the user
			// 
			stateReadiness = false;
			try
			{
				port.WriteDebugLine("send ReadAllConfiguration() command");
				CommandBuilder command  = new CommandBuilder(CommandType.CONFIGUREREADER, busAddress, hostAddress);
				// Opcode 0x41 requests the full configuration; its answer, handled in
				// port_DataReceived, is what sets online and raises OnConnected.
				command.ConfigOpcode = 0x41;

				byte[] buffRqt;
				command.GetCommand(out buffRqt);
				port.Send(buffRqt);
			}
			catch (Exception)
			{
				if (port.Online)
				{
					if (port.RTSavailable)
					{
						try
						{
							port.RTS = false;
						}
						catch (CommPortException)
						{
							port.WriteDebugLine("failed on sending ReadAllConfiguration() command, the port is closing");
							port.Locked = false;
							port.Close();
							throw new RFIDException("Device not found!");
						}
					}
					else
					{
						port.WriteDebugLine("RTS not available, failed on sending ReadAllConfiguration() command, the port is closing");
						port.Locked = false;
						port.Close();
						throw new RFIDException("Device not found!");
					}
				}
				else
				{
					port.WriteDebugLine("port not online, failed on sending ReadAllConfiguration() command, the port is closing");
				}

				port.WriteDebugLine("unknown reason, failed on sending ReadAllConfiguration() command, the port is closing");
				port.Close();
				port.Locked = false;
				throw new RFIDException("Device not found!");
			}

			// This state indicates that all is done and the user can contact the device
			port.Locked = false;
		}	// Connect

		/// <summary>
		/// Disconnects the serial communication to the device.
		/// </summary>
		public void Disconnect()
		{
			// A connection that was started but never went online may be disconnected once without
			// raising an error.
			if(maybeUnplugged)
			{
				maybeUnplugged = false;
			}
			else if(!online)
			{
				throw new RFIDException("Device not connected!");
			}

			port.Locked = true;
			first = true;
			port.WriteDebugLine("disconnecting ...");
			if (port.Online)
			{
				if (port.RTSavailable)
				{
					try
					{
						port.WriteDebugLine("send power off signal");
						port.RTS = false;
						port.IgnoreCEFrame = true;
					}
					catch (CommPortException)
					{
						port.WriteDebugLine("failed on sending power off signal");
						port.Locked = false;
						throw new RFIDException("Unable to power off the device!");
					}
				}
				else
				{
					port.WriteDebugLine("RTS not available, failed on sending power off signal");
					port.Locked = false;
					throw new RFIDException("Unable to power off the device!");
				}
			}
			else
			{
				port.WriteDebugLine("port not online, no need to power off signal");
			}
			
			port.WriteDebugLine("disconnected");
			if (debugInfo)
			{
				port.CloseLogFile();
				debugInfo = false;
			}

			port.Close();

			// Transponder objects are meaningless after the link closes, so the list is emptied.
			if(listTransponders.Count!=0)
				listTransponders.Clear();

			port.Locked = false;

			if (OnDisconnected!= null)
			{
				OnDisconnected();
			}
			// online is cleared only after OnDisconnected has run, so handlers still see Online as
			// true.
			this.online = false;
		}	// Disconnect()


		/// <summary>
		/// Reset the connected device
		/// </summary>
		public void Reset()
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}
			
			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			try
			{
				port.WriteDebugLine("send Reset() command");
				CommandBuilder _command = new CommandBuilder(CommandType.RESET, busAddress, hostAddress);

				byte[] buffRqts;
				_command.GetCommand(out buffRqts);
				// The reset answer may come with a frame that the port should skip, so skipping is
				// enabled before sending.
				port.IgnoreCEFrame=true;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.IgnoreCEFrame = false;
				port.WriteDebugLine("failed on sending Reset() command");
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}

			// Set after the send; the next readiness message is then reported as OnReseted instead
			// of OnPowerOn.
			bReset = true;

		}	// Reset


		/// <summary>
		/// Request the device type
		/// </summary>
		public void VersionRequest()
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			try
			{
				port.WriteDebugLine("send VersionRequest() command");
				CommandBuilder _command = new CommandBuilder(CommandType.VERSIONREQUEST, busAddress, hostAddress);

				byte[] buffRqts;
				_command.GetCommand(out buffRqts);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending VersionRequest() command" );
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}
		}	// VersionRequest


		/// <summary>
		/// Request the timing information
		/// </summary>
		public void TimingRequest()
		{
			if(!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;
						
			try
			{
				port.WriteDebugLine("send TimingRequest() command");
				CommandBuilder _command = new CommandBuilder(CommandType.TIMINGREQUEST, busAddress, hostAddress);

				byte[] buffRqts;
				_command.GetCommand(out buffRqts);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending TimingRequest() command" );
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}

		}	// TimingRequest


		/// <summary>
		/// Request the polling information
		/// </summary>
		public void PollingRequest()
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			try
			{
				port.WriteDebugLine("send PollingRequest() command");
				CommandBuilder _command = new CommandBuilder(CommandType.POLLINGREQUEST, busAddress, hostAddress);

				byte[] buffRqts;
				_command.GetCommand(out buffRqts);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending PollingRequest() command" );
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}
		}	// PolllingRequest


		/// <summary>
		/// Request inventory
		/// </summary>
		public void InventoryRequest()
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			try
			{
				port.WriteDebugLine("send InventoryRequest() command");
				CommandBuilder _command = new CommandBuilder(CommandType.INVENTORYREQUEST, busAddress, hostAddress);
				
				// there is a reserved field with value 0x00 which is simply passed as data 
				byte[] data = new byte[1];
				data[0] = 0x00;
				
				byte[] buffRqts;
				_command.GetCommand( out buffRqts, data);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending InventoryRequest() command" );
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}


			// When inventory is sent and there  is any card in the range for the device,
			// the NoRead answer will be received by the event handling
			// When the answer is received and there is any error contained in the answer, 
			// the corresponding event is fired in the function port_DataReceived
			// In this function only if the inventory has been sent and no error has been happened
			// the OnTransponderResponds event is called.
		}	// InventoryRequest


		#endregion	/* Request data functions */


		#region functions which change a certain property

		/// <summary>
		/// Change the address of the connected device.
		/// </summary>
		/// <param name="newAddress">The inteded new address</param>
		public void ChangeAddress(byte newAddress)
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			// The pending address is remembered so that port_DataReceived can accept answers from
			// it and commit it on confirmation; on a send failure it is rolled back.
			this.tmpBusAddress = newAddress;
			try
			{
				port.WriteDebugLine("send ChangeAddress() command");
				CommandBuilder _command = new CommandBuilder(CommandType.CHANGEADDRESS, busAddress, hostAddress);

				// Payload layout: the 4-byte serial, the device type as low byte then high byte,
				// and the new address, so that only the identified reader changes.
				byte[] data = new byte[7];
				data[0] = scannerSerial[0];
				data[1] = scannerSerial[1];
				data[2] = scannerSerial[2];
				data[3] = scannerSerial[3];
				data[4] = (byte)deviceType;
				data[5] = (byte)(((int)deviceType)>>8);
				data[6] = newAddress;

				byte[] buffRqts;
				_command.GetCommand(out buffRqts, data);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending ChangeAddress() command" );
				this.tmpBusAddress = busAddress;
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}

		}	// ChangeAddress


		/// <summary>
		/// Changes the baudrate of the connected device.
		/// </summary>
		/// <param name="newBaudrate"></param>
		public void ChangeBaudRate(RFIDBaudRates newBaudrate)
		{
			
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;
			// The pending rate is applied to the local port only when the acknowledgement arrives;
			// on a send failure it is rolled back.
			this.tmpBaudRate = newBaudrate;
			
			try
			{
				port.WriteDebugLine("send ChangeBaudRate() command");
				CommandBuilder _command = new CommandBuilder(CommandType.CHANGEBAUDRATE, busAddress, hostAddress);

				byte[] data = new byte[1];
				data[0] = (byte)newBaudrate;

				byte[] buffRqts;
				_command.GetCommand(out buffRqts, data);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending ChangeBaudRate() command" );
				this.tmpBaudRate = baudRate;
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}
		}	// ChangeBaudRate


		/// <summary>
		/// Enables the Trigger line if designed with. This function has only an effect if the device has been configured as data pump.
		/// </summary>
		/// <param name="enable">Enable the trigger line if designed with (True)</param>
		/// <remarks>
		/// Set "trigger" flag to true
		/// Set "singleshot" flag to true
		/// and set "preload" flag to true/false
		/// </remarks>
		public void SetTrigger(bool enable)
		{
			if(!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			// Unlike the other commands, this one never sets or clears port.Locked.
			try
			{
				port.WriteDebugLine( "send SetTrigger() command" );
				CommandBuilder _command = new CommandBuilder(CommandType.SET_UNSET_TRIGGER, busAddress, hostAddress);

				byte[] data = new byte[1];
				if (enable)
				{
					data[0] = 0xFF;
				}
				else
				{
					data[0] = 0x00;
				}

				byte[] buffRqts;
				_command.GetCommand(out buffRqts, data);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending SetTrigger() command" );
				throw new RFIDException("Unable to send command!");
			}
		}	// SetTrigger


		/// <summary>
		/// Set the antenna range to be equal the trigger range.
		/// </summary>
		/// <param name="enable">Set the antenna range to be equal to the trigger range if enabled. Uses the antenna range for
		/// transmitting otherwise.
		/// </param>
		/// <remarks>
		/// Set "trigger" flag to true (that means for all 8,32,64,128 transponders in range)
		/// Set "singleshot" flag to false
		/// and set "preload" flag to true
		/// </remarks>
		public void SetAntennaRange(bool enable)
		{
			if (!online)
			{
				throw new RFIDException("Device not connected!");
			}

			if (Locked)
			{
				throw new RFIDException("The device is busy. It is not allowed to contact the device while it is busy!");
			}

			port.Locked = true;

			try
			{
				port.WriteDebugLine( "send SetAntennaRange() command" );
				CommandBuilder _command = new CommandBuilder(CommandType.SET_UNSET_ANTENNARANGE, busAddress, hostAddress);

				byte[] data = new byte[1];
				if (enable)
				{
					data[0] = 0xFF;
				}
				else
				{
					data[0] = 0x00;
				}

				byte[] buffRqts;
				_command.GetCommand(out buffRqts,data);
				port.IgnoreCEFrame=false;
				port.Send(buffRqts);
			}
			catch (Exception)
			{
				port.WriteDebugLine( "failed on sending SetAntennaRange() command" );
				throw new RFIDException("Unable to send command!");
			}
			finally
			{
				port.Locked = false;
			}
		}	// SetAntennaRange

		#endregion	// functions which change a certain property



		#region Help functions

		/// <summary>
		/// Sets the port's baudrate to the given value
		/// </summary>
		/// <param name="baudrate">The baudrate to use</param>
		private void SetBaudRate(RFIDBaudRates baudrate)
		{
			switch(baudrate)
			{
				case RFIDBaudRates.BD_9600:					// Default speed
					this.port.DetailedSettings.BasicSettings.baudRate = BaudRates.CBR_9600;
					break;
				case RFIDBaudRates.BD_19200:
					this.port.DetailedSettings.BasicSettings.baudRate = BaudRates.CBR_19200;
					break;
				case RFIDBaudRates.BD_38400:
					this.port.DetailedSettings.BasicSettings.baudRate = BaudRates.CBR_38400;
					break;
			}
		}	// SetBaudRate


		
		/// <summary>
		/// Change the port baudrating
		/// </summary>
		/// <param name="newBaudRate"></param>
		private bool ChangePortBaudRate(RFIDBaudRates newBaudRate)
		{
			BaudRates comBaudrate = BaudRates.CBR_9600;
			switch ( newBaudRate )
			{
				case RFIDBaudRates.BD_9600:
					comBaudrate = BaudRates.CBR_9600;
					break;
				case RFIDBaudRates.BD_19200:
					comBaudrate = BaudRates.CBR_19200;
					break;
				case RFIDBaudRates.BD_38400:
					comBaudrate = BaudRates.CBR_38400;
					break;
			}

			try
			{
				port.ChangeBaudRate(comBaudrate);
			}
			catch (Exception)
			{
				return false;
			}

			return true;
		}	// ChangePortBaudRate
		
		#endregion	// Help functions


		#region Data extraction from the response messages

		/// <summary>
		/// Extract all configuration data from the response message
		/// </summary>
		/// <param name="data">Data string from the reader</param>
		private void ExtractConfiguration(byte[] data)
		{
			lock(this)
			{
			this.Config.Afi = data[1];													// AFI number
			
			ExtractRegister1(data[2]);													// Configuration Register 1
			
			ExtractRegister2(data[3]);													// Configuration Register 2
			
			ExtractTagType(data[4]);													// Configuration Register 3

			ExtractSwitchingTrigger(data[6]);											// Sate of SO and Trigger

			ExtractTriggerPeriod(data[7], data[8]);										// Trigger period

			ExtractSwitchingOutputPeriod(data[9], data[10]);							// Switching output period

			ExtractReadAutomatically(data[11], data[12], data[13]);						// Automatic read

			ExtractWriteAutomatically(data[14], data[15], data[16]);					// Automatic write

			// Copy data for writing to buffer
			for (int i = 0; i < RFIDConfiguration.DEFAULT_DATA_TO_WRITE_SIZE; i++)
			{
				this.Config.DataToWrite[i] = data[i+17];
			}

			if(deviceType == RFIDDeviceType.DT_RDL_210)
			{
				// The raw byte is scaled by 250, e.g. 16 gives 4000, the reset default.
				this.Config.TransmissionPower = data[97]*250;
				this.Config.NetworkAddress = data[98];
				this.Config.EasLevel = data[99];
				this.Config.DataRate = data[100];
				this.Config.TranspondersInRange = data[101];
				ExtractISO15693(data[103]);
			}
		}
	}	// ExtractConfiguration
		

		/// <summary>
		/// Extract the values into the configuration register 
		/// (called by function ExtractConfiguration)
		/// </summary>
		/// <param name="register">Parameter data</param>
		private void ExtractRegister1(byte register)
		{
			// Bit 0x01 or 0x03 selects READ; WRITE is chosen only when bits 0 and 1 are both
			// clear. With only bit 0x02 set, OperationMode is left unchanged.
			if ((register & 0x01)!=0 || (register & 0x03)!=0)
			{
				this.Config.OperationMode = RFIDOperationMode.READ;
			}
			else if ((register & 0x02) == 0)
			{
				this.Config.OperationMode = RFIDOperationMode.WRITE;
			}

			if ((register & 0x08) != 0)
			{
				this.Config.BusOperation = RFIDBusOperationMode.REPORT;
			}
			else
			{
				this.Config.BusOperation = RFIDBusOperationMode.ONLINE;
			}

			if ((register & 0x10) != 0)
			{
				this.Config.Trigger = true;
			}
			else
			{
				this.Config.Trigger = false;
			}

			if ((register & 0x20) != 0)
			{
				this.Config.SingleShot = true;
			}
			else
			{
				this.Config.SingleShot = false;
			}

			if ((register & 0x40) != 0)
			{
				this.Config.Preload = true;
			}
			else
			{
				this.Config.Preload = false;
			}
		}	// ExtractRegister1


		/// <summary>
		/// Extract the value into the configuration register two.
		/// </summary>
		/// <param name="register">The data for this register</param>
		private void ExtractRegister2(byte register)
		{
			if ((register & 0x01) != 0)
			{
				this.Config.TransmitSerial = true;
			}
			else
			{
				this.Config.TransmitSerial = false;
			}

			if ((register & 0x02) != 0)
			{
				this.Config.AntiCollision = true;
			}
			else
			{
				this.Config.AntiCollision = false;
			}

			if ((register & 0x08) != 0)
			{
				this.Config.AfiMode = true;
			}
			else
			{
				this.Config.AfiMode = false;
			}

			if ((register & 0x10) != 0)
			{
				this.Config.SwitchingOutput = true;
			}
			else
			{
				this.Config.SwitchingOutput = false;
			}

			if ((register & 0x20) != 0)
			{
				this.Config.BlockSize = RFIDBlockSize.BS_8;
			}
			else
			{
				this.Config.BlockSize = RFIDBlockSize.BS_4;
			}

		}	// ExtractRegister2


		/// <summary>
		/// Extract the tag type from a given length.
		/// </summary>
		/// <param name="register">Data of the register</param>
		private void ExtractTagType(byte register)
		{
			if ((register & (byte)TagTypeHigh.ICODE1) != 0)
			{
				this.Config.Icode1 = true;
			}
			else
			{
				this.Config.Icode1 = false;
			}

			if ((register & (byte)TagTypeHigh.ST_M_LRI512) != 0)
			{
				this.Config.St_M_Lri512 = true;
			}
			else
			{
				this.Config.St_M_Lri512 = false;
			}

			if ((register & (byte)TagTypeHigh.TAGIT) != 0)
			{
				this.Config.Tagit = true;
			}
			else
			{
				this.Config.Tagit = false;
			}

			if ((register & (byte)TagTypeHigh.ICODE2_SLI) != 0)
			{
				this.Config.Icode2 = true;
			}
			else
			{
				this.Config.Icode2 = false;
			}

			if ((register & (byte)TagTypeHigh.INFINEON_MY_D) != 0)
			{
				this.Config.InfineonMyD = true;
			}
			else
			{
				this.Config.InfineonMyD = false;
			}

			if ((register & (byte)TagTypeHigh.EM4135) != 0)
			{
				this.Config.Em4135 = true;
			}
			else
			{
				this.Config.Em4135 = false;
			}

			if ((register & (byte)TagTypeHigh.TAGIT_HFI) != 0)
			{
				this.Config.TagitHfi = true;
			}
			else
			{
				this.Config.TagitHfi = false;
			}
		}	// ExtractRegister3


		/// <summary>
		/// Extract the switching trigger from the given value.
		/// </summary>
		/// <param name="register">The data for this register</param>
		private void ExtractSwitchingTrigger(byte register)
		{
			// The two low bits are compared as a whole, so 0x03 is anti-collision.
			if ((register & 0x03) == (byte)SwitchingOutputTriggerMode.RISINGEDGE)
			{
				this.Config.TriggerMode = RFIDTriggerMode.TM_RISINGEDGE;
			}
			else if ((register & 0x03) == (byte)SwitchingOutputTriggerMode.TRAILINGEDGE)
			{
				this.Config.TriggerMode = RFIDTriggerMode.TM_TRAILINGEDGE;
			}
			else if ((register & 0x03) == (byte)SwitchingOutputTriggerMode.ANTICOLLISION)
			{
				this.Config.TriggerMode = RFIDTriggerMode.TM_ANTICOLLISION;
			}
			else
			{
				this.Config.TriggerMode = RFIDTriggerMode.TM_HIGHLEVEL;
			}

			// As above, the 0x08 and 0x20 bits are compared together, so 0x28 is SO_NROH.
			if ((register & 0x28) == (byte)SwitchingOutputTriggerMode.NROL)
			{
				this.Config.SwitchingOutputMode = RFIDSwitchingOutput.SO_NROL;
			}
			else if ((register & 0x28) == (byte)SwitchingOutputTriggerMode.RSOH)
			{
				this.Config.SwitchingOutputMode = RFIDSwitchingOutput.SO_RSOH;
			}
			else if ((register & 0x28) == (byte)SwitchingOutputTriggerMode.NROH)
			{
				this.Config.SwitchingOutputMode = RFIDSwitchingOutput.SO_NROH;
			}
			else
			{
				this.Config.SwitchingOutputMode = RFIDSwitchingOutput.SO_RSOL;
			}
		}	// ExtractSwitchingTrigger


		/// <summary>
		/// Extracts the trigger period
		/// </summary>
		/// <param name="high">The high value</param>
		/// <param name="low">The low value</param>
		private void ExtractTriggerPeriod(byte high, byte low)
		{
			// Big-endian: high 0x01 and low 0x2C give 300.
			this.Config.TriggerPeriod = (ushort)(high*256+low);
		}	// ExtractTriggerPeriod


		/// <summary>
		/// Extracts the switching output period
		/// </summary>
		/// <param name="high">The high value</param>
		/// <param name="low">The low value</param>
		private void ExtractSwitchingOutputPeriod(byte high, byte low)
		{
			this.Config.SwitchingOutputPeriod = (ushort)(high*256+low);
		}	// ExtractSwitchingOutputPeriod


		/// <summary>
		/// Extracts the values for the automatic read
		/// </summary>
		/// <param name="mode">Mode byte</param>
		/// <param name="startAddress">Start address</param>
		/// <param name="numberBlocks">Number of blocks</param>
		private void ExtractReadAutomatically(byte mode, byte startAddress, byte numberBlocks)
		{
			if (mode == 0x40)
			{
				this.Config.ReadNormalMode = true;
			}
			else
			{
				this.Config.ReadNormalMode = false;
			}

			this.Config.StartAddressRead = startAddress;
			this.Config.NumberBlocksRead = numberBlocks;
		}	// ExtractReadAutomatically


		/// <summary>
		/// Extracts the values for the automatic write
		/// </summary>
		/// <param name="mode">Mode byte</param>
		/// <param name="startAddress">Start address</param>
		/// <param name="numberBlocks">Number of blocks</param>
		private void ExtractWriteAutomatically(byte mode, byte startAddress, byte numberBlocks)
		{
			this.Config.StartAddressWrite = startAddress;
			this.Config.NumberBlocksWrite = numberBlocks;
		}	// ExtractWriteAutomatically



		/// <summary>
		/// Extract the ISO15693 params for configuration register 1 of RF x10 Reader 210.
		/// </summary>
		/// <param name="register">The configuration register one</param>
		private void ExtractISO15693(byte register)
		{
			if ((register & 0x01) != 0)
			{
				this.Config.FastCoding = true;
			}
			else
			{
				this.Config.FastCoding = false;
			}

			if ((register & 0x02) != 0)
			{
				this.Config.ModulationIndex = RFIDModulationIndex.MI_10;
			}
			else
			{
				this.Config.ModulationIndex = RFIDModulationIndex.MI_100;
			}

			if ((register & 0x04) != 0)
			{
				this.Config.SubCarrier = RFIDSubCarrier.SC_ASK;
			}
			else
			{
				this.Config.SubCarrier = RFIDSubCarrier.SC_FSK;
			}

			if ((register & 0x08) != 0)
			{
				this.Config.FastDataRate = true;
			}
			else
			{
				this.Config.FastDataRate = false;
			}
		}	// ExtractISO15693


		/// <summary>
		/// Sets the internal configuration data to reset values
		/// </summary>
		private void ResetToDefaultConfiguration()
		{
			this.Config.Afi = RFIDConfiguration.DEFAULT_AFI_ADDRESS;

			this.Config.BusOperation = RFIDBusOperationMode.REPORT;
			
			this.Config.OperationMode = RFIDOperationMode.READ;

			this.Config.Trigger = false;
			this.Config.SingleShot = true;
			this.Config.Preload = false;
			this.Config.TransmitSerial = true;
			this.Config.AntiCollision = false;
			this.Config.AfiMode = false;
			this.Config.SwitchingOutput = false;
			this.Config.BlockSize = RFIDBlockSize.BS_4;

			this.Config.Icode1 = true;
			this.Config.St_M_Lri512 = false;
			this.Config.Tagit = false;
			this.Config.Icode2 = true;
			this.Config.InfineonMyD = false;
			this.Config.Em4135 = false;
			this.Config.TagitHfi = false;

			this.Config.TriggerMode = RFIDTriggerMode.TM_HIGHLEVEL;
			this.Config.SwitchingOutputMode = RFIDSwitchingOutput.SO_RSOL;

			this.Config.TriggerPeriod = RFIDConfiguration.DEFAULT_TRIGGER_PERIOD;
			this.Config.SwitchingOutputPeriod = RFIDConfiguration.DEFAULT_SWITCHING_PERIOD;

			this.Config.ReadNormalMode = true;
			this.Config.StartAddressRead = RFIDConfiguration.DEFAULT_START_ADDRESS_READ;
			this.Config.NumberBlocksRead = RFIDConfiguration.DEFAULT_NUMBER_BLOCKS_READ;

			this.Config.StartAddressWrite = RFIDConfiguration.DEFAULT_START_ADDRESS_WRITE;
			this.Config.NumberBlocksWrite = RFIDConfiguration.DEFAULT_NUMBER_BLOCKS_WRITE;

			this.Config.DataToWrite = new byte[RFIDConfiguration.DEFAULT_DATA_TO_WRITE_SIZE];

			if(deviceType == RFIDDeviceType.DT_RDL_210)
			{
				this.Config.TransmissionPower = RFIDConfiguration.DEFAULT_TRANSMISSION_POWER;
				this.Config.NetworkAddress = RFIDConfiguration.DEFAULT_NETWORK_ADRESS;
				this.Config.EasLevel = RFIDConfiguration.DEFAULT_EASLEVEL;
				this.Config.DataRate = RFIDConfiguration.DEFAULT_DATA_RATE;
				this.Config.TranspondersInRange = RFIDConfiguration.DEFAULT_TRANSPONDERS_IN_RANGE;

				this.Config.FastCoding = true;
				this.Config.ModulationIndex = RFIDModulationIndex.MI_10;
				this.Config.SubCarrier = RFIDSubCarrier.SC_ASK;
				this.Config.FastDataRate = true;
			}
		}	// ResetToDefaultConfiguration		


		#endregion


		#region Common Events
		
		/// <summary>
		/// Event handler which informs that a character has been received over the port
		/// </summary>
		/// <param name="ch"></param>
		private void port_DataReceived(byte ch)
		{
			// Only this check bounds the write below; a frame of more than 255 bytes without a
			// 0xFE terminator wraps to index 0 and the earlier bytes are overwritten, so the
			// oversized frame is lost rather than overrunning the buffer.
			if (rxIndex >= RXBUFFERSIZE)
			{
				// the frame does not fit into the receive buffer, start over
				rxIndex = 0;
			}

			rxBuffer[rxIndex] = ch;
			// 0xFE is treated as the frame terminator, so a whole frame is parsed only when this
			// byte arrives; rxIndex+1 is then the frame length, e.g. a terminator at index 11
			// gives a 12-byte frame.
			if (ch == 0xFE)
			{
				// Determine what sort of scanner response it is
				ScannerResponse responseScanner = null;

				// While a ChangeAddress is outstanding, tmpBusAddress differs from busAddress;
				// byte 4 of the frame is compared with the old address to decide which address the
				// parser should expect, so answers from either the old or the new address are
				// accepted.
				if (tmpBusAddress != busAddress)
				{
					if (rxBuffer[4] == busAddress)
					{
						responseScanner = new ScannerResponse(hostAddress, busAddress);
					}
					else
					{
						responseScanner = new ScannerResponse(hostAddress, tmpBusAddress);
					}
				}
				else
				{
					responseScanner = new ScannerResponse(hostAddress, busAddress);
				}

				// The first VersionRequest during Connect is sent to bus address 0, so the parser
				// is told whether this answer belongs to that first request.
				responseScanner.FirstTime = firstVersReq;
				
				int errorCode;
				byte[] data;
				if (responseScanner.Parse(rxBuffer,rxIndex+1,out errorCode, out data))
				{
					// Error codes 0 to 31 are handled as successful answers and dispatched by
					// command type; any other code from a successful parse is reported as a
					// hardware error.
					if ( errorCode >= 0 && errorCode < 32 )
					{
						// Process response depending on command type
						switch (responseScanner.CmdType)
						{
							case CommandType.GLOBALSCANNERREQUEST:
							case CommandType.READFROMDB:
							case CommandType.WRITETODB:
							case CommandType.DEVICECONFIG:
								break;

							case CommandType.RESET:	// ************		Reset
								port.WriteDebugLine("Reset() answer received");
								if (listTransponders.Count > 0)
								{
									listTransponders.Clear();
								}
								break;

							case CommandType.VERSIONREQUEST:
								// ************		VersionRequest		=> OnVersionInfo
								if (data.Length < 10)
								{
									ReportInvalidResponse();
									break;
								}
								ExtractVersion(data);
								// The bus address is learned from the first version answer only;
								// later answers leave it unchanged.
								if(firstVersReq)
								{
									busAddress = responseScanner.BusAddress;
									tmpBusAddress = busAddress;
									firstVersReq=false;
								}
								// Connect polls this flag in its busy-wait loop; setting it ends
								// the retry loop there.
								receiveVersRequest = true;
								port.WriteDebugLine("VersionRequest() answer received");
								// During Connect, first is still true, so the version answer it
								// triggers raises no OnVersionInfo event.
								if (!first && OnVersionInfo != null)
								{
									OnVersionInfo();
								}
								break;

							case CommandType.TIMINGREQUEST:	// ************		TimingRequest	=> OnTimingInfo
								port.WriteDebugLine("TimingRequest() answer received");
								// ExtractTimingInfo reads data[0] to data[5] as three
								// little-endian 16-bit values.
								if (data.Length < 6)
								{
									ReportInvalidResponse();
									break;
								}
								if (OnTimingInfo != null)
								{
									ushort maxPoll;
									ushort minBreak;
									ushort maxDelay;
									ExtractTimingInfo(data, out maxPoll, out minBreak, out maxDelay);
									if (OnTimingInfo != null)
									{
										OnTimingInfo(maxPoll, minBreak, maxDelay);
									}
								}
								break;

							case CommandType.POLLINGREQUEST: // ************		PollingRequest	 => OnPollingInfo
								port.WriteDebugLine("PollingRequest() answer received");
								if (OnPollingInfo != null)
								{
									OnPollingInfo();
								}
								break;

							case CommandType.INVENTORYREQUEST:
								port.WriteDebugLine("InventoryRequest() answer received --- not normal answer");
								break;

							case CommandType.CHANGEADDRESS:	// ************		ChangeAddress	=> OnAddressChange 
								port.WriteDebugLine("ChangeAddress() answer received");
								// The new address is committed only when the reader confirms it;
								// until then commands still go to the old address.
								busAddress = tmpBusAddress;

								if (OnAddressChanged != null)
								{
									OnAddressChanged();
								}
								break;

							case CommandType.CHANGEBAUDRATE:// ************		ChangeBaudrate		=> OnBaudrateChanged 	
								port.WriteDebugLine("ChangeBaudrate() answer received");
								// The local port speed is switched only after the reader has
								// acknowledged the change, so the acknowledgement itself is still
								// received at the old speed. If the port change fails, baudRate
								// keeps its old value while the reader may already run at the new
								// speed.
								if (!ChangePortBaudRate(tmpBaudRate))
								{
									// Error Handling
									RFIDError error = new RFIDError(RFIDErrorCodes.ERR_CHG_BAUDRATE_PORT);
									if (OnHardwareError != null)
									{
										OnHardwareError(error);
									}
								}
								else
								{
									baudRate = tmpBaudRate;
									if (OnBaudrateChanged != null)
									{
										OnBaudrateChanged();
									}
								}
								break;

							case CommandType.SET_UNSET_ANTENNARANGE:// ************		SetAntennaRange		=> OnAntennaRangeChanged
								port.WriteDebugLine("SetAntennaRange() answer received");
								if (OnAntennaRangeChanged != null)
								{
									OnAntennaRangeChanged();
								}
								break;

							case CommandType.READTRANSPONDER:
								port.WriteDebugLine("ReadTransponder() answer received --- not normal answer");
								break;

							case CommandType.NOREAD:	// ************		Inventory
							{
								// Inventory and read answers that arrive before Connect has
								// completed are dropped.
								if (Online)
								{
									byte[] serialNumber;
									byte tagType;
									byte[] dataRead;
									bool inventory;
									if (ExtractReadData(data, out serialNumber, out tagType, out dataRead, out inventory))
									{
										RFIDTransponder transponder = new RFIDTransponder(this, port, serialNumber, tagType);
										// The list holds each serial number once, but the event
										// below is raised for every answer, including repeats.
										if (IsNewTransponder(serialNumber) == true)
										{
											lock(this){	listTransponders.Add(transponder);	}
										}
										if (inventory)
										{
											port.WriteDebugLine("InventoryRequest() answer received");
											if (OnTransponderResponds != null)
											{                                                
												OnTransponderResponds(transponder);
											}
										}
										else
										{
											port.WriteDebugLine("ReadTransponder() answer received");
											if ((dataRead != null) && OnTransponderRead != null)
											{
												OnTransponderRead(transponder, dataRead);
											}
										}
									}
								}
							}
								break;

							case CommandType.CONFIGUREREADER:
								// A configuration answer with more than one data byte is treated
								// as a read-all answer. A shorter answer is a write or reset
								// acknowledgement, and port.ResetConfiguration tells which of the
								// two it is.
								if(data.Length>1)
								{
									// ExtractConfiguration reads up to data[88]; for the RDL 210
									// it reads up to data[103], so the minimum lengths are 89 and
									// 104.
									if (data.Length < 89 || (deviceType == RFIDDeviceType.DT_RDL_210 && data.Length < 104))
									{
										ReportInvalidResponse();
										break;
									}
									ExtractConfiguration(data);
									port.WriteDebugLine("ReadAllConfiguration() answer received");
									// This answer to the ReadAllConfiguration sent by Connect
									// completes the connection; online is set here and not in
									// Connect.
									if (first)
									{
										online = true;
										first = false;
										port.Locked = false;
										maybeUnplugged=false;
										port.IgnoreCEFrame = false;
										if(OnConnected!=null)
										{
											OnConnected();
										}
									}
									else
									{
										if (OnReadConfiguration != null)
										{
											OnReadConfiguration();
										}
									}
								}
								else if(port.ResetConfiguration)
								{
									ResetToDefaultConfiguration();
									port.WriteDebugLine("ResetAllConfiguration() answer received");
									port.ResetConfiguration = false;
									if (OnResetConfiguration != null)
									{
										OnResetConfiguration();
									}
								}
								else
								{
									port.WriteDebugLine("WriteAllConfiguration() answer received");
									if (OnWriteConfiguration != null)
									{
										OnWriteConfiguration();
									}
								}
								break;

							case CommandType.WRITETRANSPONDER:
								port.WriteDebugLine("WriteTransponder() answer received");
								if (OnTransponderWrite != null)
								{
									OnTransponderWrite();
								}
								break;

							case CommandType.STATEOFREADINESS:
								if (data.Length < 1)
								{
									ReportInvalidResponse();
									break;
								}
								// The reader reports its bus address in a readiness message, so
								// both addresses are overwritten and any pending address change is
								// dropped.
								busAddress = data[0];
								tmpBusAddress = data[0];
								port.WriteDebugLine("State of Readiness answer received");
								// The same readiness message means power-up during Connect,
								// completion of a Reset when bReset is set, and a spontaneous
								// power-on otherwise.
								if (first)
								{
									stateReadiness = true;
								}
								else if (bReset)
								{
									bReset = false;
									if (OnReseted != null)
									{
										OnReseted();
									}
								}
								else
								{
									if (OnPowerOn != null)
									{
										OnPowerOn();
									}
								}
		
								break;

						}	// switch
					}
					else
					{
						port.WriteDebugLine( string.Format("answer received but it's an error = {0:X}", errorCode) );
						if(port.ResetConfiguration)
						{
							port.ResetConfiguration = false;
						}

						// An error during connection powers the reader off and closes the port, so
						// a failed connect leaves no open port behind.
						if (first)
						{
							this.online = false;

							first = true;
							if (port.Online)
							{
								if (port.RTSavailable)
								{
									try
									{
										port.RTS = false;
										port.IgnoreCEFrame = true;
									}
									catch (CommPortException)
									{
										port.WriteDebugLine("(error !=0) failed to power off the device!");
										if (OnHardwareError != null)
										{
											OnHardwareError(new RFIDError(RFIDErrorCodes.ERR_UNABLE_POWER_OFF));
										}
									}
								}
								else
								{
									port.WriteDebugLine("(error !=0), RTS not available, failed to power off the device!");
									if (OnHardwareError != null)
									{
										OnHardwareError(new RFIDError(RFIDErrorCodes.ERR_UNABLE_POWER_OFF));
									}
								}
							}
							else
							{
								port.WriteDebugLine("(error !=0), port not online, no need to power off the device!");
							}
							port.Close();
						}
						if (OnHardwareError!= null)
						{
							// The raw code, which is 32 or higher, is cast directly to
							// RFIDErrorCodes.
							OnHardwareError(new RFIDError((RFIDErrorCodes)errorCode));
						}
					}
				}
				else
				{// unsuccessful parse, we should check whether this error has been filtered or not
					port.WriteDebugLine( string.Format("answer received but it is an error = {0:X}", errorCode) );
					// filter error and make corresponding processing

					bool ignoreError=false;
					RFIDError filteredError=null;
					
					switch ( errorCode )
					{
						// Code 260 is dropped silently and also does not tear down a connection in
						// progress.
						case (int)RFIDErrorCodes.ERR_RESPONSE_IGNORED:
							ignoreError = true;
							// port to ignore the CE frame(if any )
							break;
						case (int)RFIDErrorCodes.ERR_INVALID_RESPONSE_FORMAT:
						case (int)RFIDErrorCodes.ERR_CRC_FAILED:
							filteredError = new RFIDError ( (RFIDErrorCodes) errorCode );
							break;
						case (int)RFIDErrorCodes.ERR_COMM:
						case (int)RFIDErrorCodes.ERR_CHG_BAUDRATE_PORT:
						// 258, 259 and any unlisted code are all reported as ERR_UNKNOWN.
						default:				// treat it as UNKNOWN ERROR
							filteredError = new RFIDError(RFIDErrorCodes.ERR_UNKNOWN);
							break;
					}

					// Outside a connection attempt, a failed parse only raises the error; the port
					// stays open.
					if (first && !ignoreError)
					{	// answer may be invalid, we shold close port to ensure correct port
						this.online = false;
						
						first = true;
						if (port.Online)
						{
							if (port.RTSavailable)
							{
								try
								{
									port.RTS = false;
									port.IgnoreCEFrame = true;
								}
								catch (CommPortException)
								{
									port.WriteDebugLine("(error from response) failed to power off the device!");
									if (OnHardwareError != null)
									{
										OnHardwareError(new RFIDError(RFIDErrorCodes.ERR_UNABLE_POWER_OFF));
									}
								}
							}
							else
							{
								port.WriteDebugLine("(error from response), RTS not available, failed to power off the device!");
								if (OnHardwareError != null)
								{
									OnHardwareError(new RFIDError(RFIDErrorCodes.ERR_UNABLE_POWER_OFF));
								}
							}
						}
						else
						{
							port.WriteDebugLine("(error from response), port not online, no need to power off the device!");
						}
						port.Close();
					}
					if (port.ResetConfiguration)
					{
						port.ResetConfiguration = false;
					}

					if (OnHardwareError != null && filteredError != null)
					{
						OnHardwareError(filteredError);
					}
				}

				// Reset after every terminator, whether the frame parsed or not, so the next byte
				// starts a new frame.
				rxIndex = 0;
			}
			else
			{
				rxIndex++;
			}
		}		// port_DataReceived


		/// <summary>
		/// Extract the version from a data string
		/// </summary>
		/// <param name="data">The data string from the reader</param>
		private void ExtractVersion(byte[] data)
		{
			lock (this)
			{
				// extract serial number
				for(int i=0; i<4; i++)
				{
					this.scannerSerial[i] = data[i];
				}

				// extract device type
				switch ((RFIDDeviceType)(256*data[5]+data[4]))
				{
					case RFIDDeviceType.DT_RDL_30:
						this.deviceType = RFIDDeviceType.DT_RDL_30;
						break;
					case RFIDDeviceType.DT_RDL_90:
						this.deviceType = RFIDDeviceType.DT_RDL_90;
						break;
					case RFIDDeviceType.DT_RDL_150:
						this.deviceType = RFIDDeviceType.DT_RDL_150;
						break;
					case RFIDDeviceType.DT_RDL_210:
						this.deviceType = RFIDDeviceType.DT_RDL_210;
						break;
					case RFIDDeviceType.DT_RDK_1:
						this.deviceType = RFIDDeviceType.DT_RDK_1;
						break;
					default:
						this.deviceType = RFIDDeviceType.DT_UNKNOWN;
						break;
				}

				// extract software version
				softwareVersion = new RFIDVersion( (data[6]>>4)*10+(data[6]&0x0F), (data[7]>>4)*10+(data[7]&0x0F) );
				hardwareVersion = new RFIDVersion( (data[8]>>4)*10+(data[8]&0x0F), (data[9]>>4)*10+(data[9]&0x0F) );
			}
		}	// ExtractVersion


		/// <summary>
		/// Extract the time values
		/// </summary>
		/// <param name="data">The data of the device</param>
		/// <param name="maxPoll">Out: The maximum polling time (J)</param>
		/// <param name="minBreak">Out: The minimum pause between polls</param>
		/// <param name="maxDelay">Out: The maximum response time of the device (msec)</param>
		private void ExtractTimingInfo(byte[] data, out ushort maxPoll, out ushort minBreak, out ushort maxDelay)
		{
			// Little-endian, the opposite order of the configuration periods: bytes 0x2C,0x01 give
			// 300.
			maxPoll = (ushort)(data[0]+256*data[1]);
			minBreak = (ushort)(data[2]+256*data[3]);
			maxDelay = (ushort)(data[4]+256*data[5]);
		}	// ExtractTimingInfo


		/// <summary>
		/// Extract the serial number from a given data string and check first for errors.
		/// </summary>
		/// <param name="data">The data string from the rx buffer</param>
		/// <param name="serialNumber">Out: The buffer that will be filled with serial number</param>
		/// <param name="tagType">Out: The tag type of the transponder</param>
		/// <returns>True if no error occured.<BR/>Otherwise false.</returns>
		private bool ExtractInventoryInfo(byte[] data, out byte[] serialNumber, out byte tagType)
		{
			serialNumber = null;
			byte errorCode = data[2];
			tagType = data[3];
			byte startBlockNumber = data[4];
			byte afiNumber = data[5];
			byte length = data[6];

			// An inventory record must report error 0x01, start block 1, AFI 0 and length 8;
			// anything else is rejected as malformed.
			if (errorCode != 0x01 || startBlockNumber != 0x01 || afiNumber != 0x00 ||length != 0x08)
			{
				RFIDError error = new RFIDError(RFIDErrorCodes.ERR_INVALID_RESPONSE_FORMAT);
				if (OnHardwareError != null)
				{
					OnHardwareError(error);
				}
				return false;
			}

			serialNumber = new byte[8];
			for (int i = 0; i < 8; i++)
			{
				serialNumber[i] = data[7+i];
			}

			return true;
		}	// ExtractInventoryInfo


		/// <summary>
		/// Extract all data from an incoming message
		/// </summary>
		/// <param name="data">The incoming message's data</param>
		/// <param name="serialNumber">Out: The serial number of the transponder</param>
		/// <param name="tagType">Out: The tag type of the transponder</param>
		/// <param name="dataRead">Out: The data which were read</param>
		/// <param name="inventory">Out: Determines whether it was an inventory or not</param>
		/// <returns>True if no error occured.<BR/>Otherwise false.</returns>
		private bool ExtractReadData(byte[] data, out byte[] serialNumber, out byte tagType, out byte[] dataRead, out bool inventory)
		{
			serialNumber = null;
			dataRead = null;
			tagType = 0;
			inventory = false;

			// Check length to determine whether the requested was an invtory or not
			if ( data.Length == 15 )
			{	// inventory
				if (ExtractInventoryInfo(data, out serialNumber, out tagType) == false)
				{
					return false;
				}
				inventory = true;
				return true;
			}
			else if ( data.Length >= 20 )
			{
				if (ExtractInventoryInfo(data, out serialNumber, out tagType) == false)
				{
					return false;
				}

				if (data.Length > 0)
				{
					dataRead = new byte[data.Length - 20];
					for (int i = 20; i < data.Length; i++)
					{
						dataRead[i-20] = data[i];
					}
				}

				return true;
			}
			else
			{
				if (this.Locked)
				{
					port.Locked = false;
				}

				RFIDError error = new RFIDError(RFIDErrorCodes.ERR_INVALID_RESPONSE_FORMAT);
				if (OnHardwareError != null)
				{
					OnHardwareError(error);
				}

				return false;
			}
		}		// ExtractReadData


		#endregion		// Data extraction from the response messages


		#region Internal functions

		/// <summary>
		/// Check whether the transponder is the same as an old transponder.
		/// </summary>
		/// <param name="serialNumber">The serial number of the new transponder</param>
		/// <returns>True if we do not have the transponder in the list already,
		/// otherwise false.</returns>
		private bool IsNewTransponder(byte[] serialNumber)
		{
			bool answer = true;

			if (listTransponders.Count != 0)
			{
				foreach(RFIDTransponder rt in listTransponders)
				{
					int identical = 0;
					// All 8 bytes are compared; a transponder counts as known only when every byte
					// matches.
					for (int i = 0; i < 8; i++)
					{
						if (rt.SerialNumber[i] == serialNumber[i])
						{
							identical++;
						}
					}
					if (identical == 8)
					{
						answer = false;
						break;
					}
				}
			}
			return answer;
		}	// IsNewTransponder


		/// <summary>
		/// Reports a response whose data is too short for its command type.
		/// </summary>
		private void ReportInvalidResponse()
		{
			if (OnHardwareError != null)
			{
				OnHardwareError(new RFIDError(RFIDErrorCodes.ERR_INVALID_RESPONSE_FORMAT));
			}
		}	// ReportInvalidResponse



		private void port_OnError(int errorCode) 
		{
			RFIDError error = null;

			switch ( errorCode )
			{
				// 1000 is a communication failure; it is reported and the connection is torn
				// down. 1001 is ignored.
				case 1000:
					error = new RFIDError(RFIDErrorCodes.ERR_COMM);
			
					if (OnHardwareError != null)
					{
						this.OnHardwareError(error);
					}
			
					if (this.Online)
					{
						this.Disconnect();
					}
					break;
				case 1001:
					break;
			}

			// unlock port since the port may be unlocked due to corresponding error!
			if(Locked)
			{
				port.Locked = false;
			}

			if (bReset)
			{
				bReset = false;
			}

			if (port.ResetConfiguration)
			{
				port.ResetConfiguration = false;
			}
		}	// port_OnError
		#endregion


		#region License Info

        /// <summary>
        /// Returns an empty string when the key or value is missing or cannot be read; all
        /// exceptions are swallowed.
        /// </summary>
        internal static string ReadLicenseValue()
		{
			RegistryKey hkml = PDACommon.Registry.LocalMachine;
			RegistryKey regCurrent1 = null;
			string result = string.Empty;
			try
			{
				// Opened writable although it is only read.
				regCurrent1 = hkml.OpenSubKey(REGKEY_COMPANY_PRODUCT,true);
				if (regCurrent1 != null)
				{
					object o = null;
					o = regCurrent1.GetValue(REGKEY_VALUE);
					if (o != null)
					{
						result = (string)o;
					}
				}
			}
			catch(Exception)
			{
			}
			finally
			{
				if (regCurrent1 != null)
				{
					regCurrent1.Close();
				}
			}

			return result;
		}	// ReadLicenseValue

		#endregion

	}	// class RFIDScanner

}	// namespace SelveLor
