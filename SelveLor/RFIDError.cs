using System;

namespace SelveLor {
	/// <summary>
	/// Represents the errors of RFx10 boards.
	/// </summary>
	public sealed class RFIDError {
		
		// Member
		private RFIDErrorCodes errorCode;
		
		internal RFIDError(RFIDErrorCodes errorCode) {
			this.errorCode = errorCode;
		}

		/// <summary>
		/// Error code. Value is an enumeration of possible errors.
		/// </summary>
		public RFIDErrorCodes ErrorCode {
			get {
				return errorCode;
			}
		}

		/// <summary>
		/// Returns a description of the error code.
		/// </summary>
		/// <returns>A string description of the error code.</returns>
		public override string ToString() {
			// Every branch assigns ret, so it is always set before it is returned.
			string ret;
			
			switch (this.errorCode) {
				case RFIDErrorCodes.ERROR_SUCCESS:
					ret = "No error occurred, command successfully executed!";
					break;
				
				case RFIDErrorCodes.ERR_BAD_CMD:
					ret = "This command was not implemented for this device!";
					break;
				
				case RFIDErrorCodes.ERR_UNKNOWN:
					ret = "Unknown error!";
					break;
				
				case RFIDErrorCodes.ERR_READ_ERR:
					ret = "No data could be read!";
					break;
				
				case RFIDErrorCodes.ERR_INVALID_ADR:
					ret = "Access to unknown address or any other kind of index out of range!";
					break;
				
				case RFIDErrorCodes.ERR_INVALID_DATA:
					ret = "Invalid data was sent!";
					break;
				
				case RFIDErrorCodes.ERR_CMD_STARTED:
					ret = "The process will take a long time!";
					break;
				
				case RFIDErrorCodes.ERR_CMD_REFUSED:
					ret = "Command refused! The command is temporarily not allowed!";
					break;
				
				case RFIDErrorCodes.ERR_NO_CARD:
					ret = "No card in scanner range!";
					break;
				
				case RFIDErrorCodes.ERR_INVALID_SERNUM:
					ret = "Invaid serial number!";
					break;
				
				case RFIDErrorCodes.ERR_WRITE_ERR:
					ret = "Unable to write data!";
					break;

				case RFIDErrorCodes.ERR_INVALID_RESPONSE_FORMAT:
					ret = "Data received is in an invalid format!";
					break;

				case RFIDErrorCodes.ERR_CRC_FAILED:
					ret = "Ivalid checksum!";
					break;

				case RFIDErrorCodes.ERR_CHG_BAUDRATE_PORT:
					ret = "Device changed baud rate successfully but the serial comm failed! You have to reconnect with the new baud rate!";
					break;

				case RFIDErrorCodes.ERR_COMM:
					ret = "Hardware error! You have to reconnect!";
					break;

				case RFIDErrorCodes.ERR_UNABLE_POWER_OFF:
					ret = "Unable to power off the device!";
					break;

				default:
					// Eh! We have to remember that this kind of error is a bit different from the other ones!
					if ((errorCode > RFIDErrorCodes.ERROR_SUCCESS) && ((int) errorCode <= 31)) {
						// We can have more than one
						ret = "";
						if ((errorCode & RFIDErrorCodes.ERR_BAD_OPERATING_VOLTAGE) == RFIDErrorCodes.ERR_BAD_OPERATING_VOLTAGE)
							ret += "Bad Operating Voltage!\r\n";
						if ((errorCode & RFIDErrorCodes.ERR_SABOTAGE_ALARM) == RFIDErrorCodes.ERR_SABOTAGE_ALARM)
							ret += "Sabotage Alarm!\r\n";
						if ((errorCode & RFIDErrorCodes.ERR_MALFUNCTION) == RFIDErrorCodes.ERR_MALFUNCTION)
							ret += "Malfunction!\r\n";
						if ((errorCode & RFIDErrorCodes.ERR_DEVICE_ALERT) == RFIDErrorCodes.ERR_DEVICE_ALERT)
							ret += "Device Alert!\r\n";
						if ((errorCode & RFIDErrorCodes.ERR_PENDING_ALERTS) == RFIDErrorCodes.ERR_PENDING_ALERTS)
							ret += "Pending Alerts!";
						
						// The trailing line break of the last matched flag is removed. If "Pending
						// Alerts!" is set, it ends the text without one. If no flag bit matches,
						// the result is an empty string.
						if (ret.EndsWith("\r\n"))
							ret = ret.Substring(0, ret.LastIndexOf("\r\n"));
					} else
						ret = "Error undefined!";
					break;
			}	// End of switch

			return ret;
		}	// End of ToString

	}	// End of Class RFIDError
}	// End of Namespace
