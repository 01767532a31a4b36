/*
 * Enumerations for an RFID reader: error codes, status bits, device types, reader settings, and
 * internal byte encodings for output, trigger, tag type and serial options.
 */
using System.Runtime.CompilerServices;
using PDACommon;

namespace SelveLor
{
	public enum RFIDErrorCodes
	{
		ERROR_SUCCESS,
		ERR_BAD_CMD = 32,	// 0x20
		/// <summary>
		/// Implicitly 33, one above ERR_BAD_CMD.
		/// </summary>
		ERR_UNKNOWN,
		ERR_READ_ERR = 36,
		ERR_INVALID_ADR = 39,
		ERR_INVALID_DATA = 40,
		ERR_CMD_STARTED = 42,
		ERR_CMD_REFUSED = 53,
		ERR_NO_CARD = 128, // 0x80
		ERR_INVALID_SERNUM = 129,
		ERR_WRITE_ERR = 131,
		/// <summary>
		/// Codes from 0x100 upward exceed a byte, unlike the codes below them.
		/// </summary>
		ERR_INVALID_RESPONSE_FORMAT = 256, // 0x0100
		ERR_CRC_FAILED = 257,
		ERR_COMM = 258,
		ERR_CHG_BAUDRATE_PORT = 259,
		ERR_RESPONSE_IGNORED = 260,
		ERR_UNABLE_POWER_OFF = 261,
	}

	/// <summary>
	/// Each member is a distinct bit, so one status byte can carry several at once.
	/// </summary>
	public enum RFIDErrorCodesBits : byte
	{
		BAD_VOLTAGE = 1,
		SABOTAGE_ALARM = 2,
		MALFUNCTION = 4,
		DEVICE_ALERT = 8,
		PENDING_ALERTS = 16, // 0x10
	}

	public enum RFIDDeviceType
	{
		DT_UNKNOWN,
		DT_RDK_1 = 8239,
		DT_RDL_30 = 8237,
		DT_RDL_90 = 8233,
		DT_RDL_150 = 8236,
		DT_RDL_210 = 8230
	}

	public enum RFIDSubCarrier
	{
		SC_FSK,
		SC_ASK
	}

	public enum RFIDSwitchingOutput
	{
		SO_RSOL,
		SO_NROL,
		SO_RSOH,
		SO_NROH
	}

	public enum RFIDModulationIndex
	{
		MI_100,
		MI_10
	}

	public enum RFIDTriggerMode
	{
		TM_HIGHLEVEL,
		TM_RISINGEDGE,
		TM_TRAILINGEDGE,
		TM_ANTICOLLISION
	}

	public enum RFIDOperationMode : byte
	{
		WRITE,
		READ,
		BUFFERED_READ = 3
	}

	/// <summary>
	/// Output members use bits 0x08 and 0x20, with NROH being both, while trigger members use the
	/// low two bits, so one byte can hold both, e.g. NROH | ANTICOLLISION = 0x2B.
	/// </summary>
	internal enum SwitchingOutputTriggerMode : byte
	{
		NROL = 0x08,
		RSOH = 0x20,
		NROH = 0x28,
		RISINGEDGE = 0x01,
		TRAILINGEDGE = 0x02,
		ANTICOLLISION = 0x03
	}

	internal enum TagTypeHigh : byte
	{
		ICODE1 = 0x02,
		ST_M_LRI512 = 0x04,
		TAGIT = 0x08,
		ICODE2_SLI = 0x10,
		INFINEON_MY_D = 0x20,
		EM4135 = 0x40,
		TAGIT_HFI = 0x80
	}

	internal enum StopBits
	{
		one,
		onePointFive,
		two
	}

	internal enum RTSControlFlow
	{
		disable,
		enable,
		handshake,
		toggle
	}
}
