/*
 * Defines the library's exception type, whose message is one of the fixed texts below;
 * RFIDConfiguration throws it for offline or busy devices, forbidden setting combinations in
 * Write, RDL210-only properties set on other devices, and out-of-range values.
 */
using System;

namespace SelveLor {
	/// <summary>
	/// Represents commom exceptions thrown by the library.
	/// </summary>
	public sealed class RFIDException : ApplicationException	{
		
		#region Error Messages
		internal const string DEVICE_ALREADY_CONNECTED = "Device is already connected!";
		/// <summary>
		/// Read, Write and ResetToDefault throw this when the scanner reports Locked, before they
		/// lock the port.
		/// </summary>
		internal const string DEVICE_BUSY = "The device is busy. It is not allowed to contact the device while it is busy!";
		internal const string UNABLE_POWER_UP = "Unable to power up the device!";
		internal const string UNABLE_POWER_OFF = "Unable to power off the device!";
		internal const string DEVICE_NOT_FOUND = "Device not found!";
		internal const string UNABLE_SEND_COMMAND = "Unable to send command!";
		internal const string DEVICE_NOT_CONNECTED = "Device not connected!";
		internal const string VALUE_BETWEEN_1_255 = "The value must be between 1 and 255!";
		internal const string NODATA_TO_WRITE = "There is no data to be written!";
		/// <summary>
		/// Write raises this when Trigger is true and SingleShot is false, before any frame is
		/// built.
		/// </summary>
		internal const string TRIGGER_PERMANENT_OUTPUT = "Trigger and permanent output: combination not allowed!";
		internal const string ANTICOLLISION_NORMAL_TRIGGER = "Anti-collision and normal trigger mode: combination not allowed!";
		internal const string ANTICOLLISION_PRELOAD = "Anti-collision and preload: combination not allowed!";
		internal const string ANTICOL_TRIG_NOT_ANTICOL = "Anti-collision and trigger mode different from anti-collision: combination not allowed!";
		internal const string ANTICOL_NOT_TRIG_ANTICOL = "Anti-collision not set and trigger mode set to anticollision: combination not allowed!";
		internal const string CHANGING_TRANSMISSION = "Changing transmission power for this kind of device it is not allowed!";
		/// <summary>
		/// TransmissionPower first rounds down to a multiple of 250 and checks that result, so
		/// 10249 is stored as 10000, while 490 becomes 250 and is rejected with this text.
		/// </summary>
		internal const string VALUE_BETWEEN_500_10000 = "The value must be between 500 and 10000 miliwatts!";
		internal const string CHANGING_NETWORK_ADDRESS = "Changing network address for this kind of device it is not allowed!";
		internal const string CHANGING_EAS = "Changing EAS level for this kind of device it is not allowed!";
		internal const string CHANGING_DATA_RATE = "Changing data rate at the air interface for this kind of device it is not allowed!";
		internal const string CHANGING_NUMBER_TRANSPONDERS = "Changing the number of transponders in range for this kind of device it is not allowed!";
		/// <summary>
		/// TranspondersInRange accepts only the eight listed powers of two; any other byte,
		/// including 0, raises this.
		/// </summary>
		internal const string VALUE_BETWEEN_1_128 = "The value must be one of these: 1; 2; 4; 8; 16; 32; 64; 128!";
		internal const string CHANGING_CONDING_DATA = "Changing the conding of data for this kind of device it is not allowed!";
		internal const string CHANGING_MODULATION = "Changing the modulation index for this kind of device it is not allowed!";
		internal const string CHANGING_SUBCARRIER = "Changing the subcarrier for this kind of device it is not allowed!";
		internal const string CHANGING_FAST_DATA_RATE = "Changing the data rate for this kind of device it is not allowed!";
		/// <summary>
		/// Used as a prefix: the DataToWrite setter appends the 72-byte limit and " bytes!" to it.
		/// </summary>
		internal const string AMMOUNT_DATA = "Maximum amount of data is ";
		#endregion

		/// <summary>
		/// Internal, so only code in this assembly raises it; the description becomes Message.
		/// </summary>
		internal RFIDException (string description) : base(description) {
		}
	}	// End of Class RFIDException
}	// End of Namespace
