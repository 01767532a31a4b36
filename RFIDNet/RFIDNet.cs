/*
 * Wraps a native RFID.dll in managed classes for a Windows CE device. The enums name the integer
 * codes these wrappers exchange with the native side. RFIDTempSens handles temperature-logging
 * tags, casting native results to RFID_ERROR and converting between ticks and temperatures using
 * the tag's two calibration points. RFIDTagIt and RFIDCommon turn native integer results into
 * Boolean or enum values, and the caller passes StringBuilder buffers to receive text results.
 * RFIDMessage owns a hidden message window that forwards the power-resume message to subscribed
 * handlers.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.WindowsCE.Forms;

namespace RFIDNet
{

#region TAG_TYPE
/// <summary>Low Frequency Tag Type</summary>
public enum TAG_TYPE_LF
{
	ACTIVATE_ALL_TAGS   =   0,
	EM4x02              =   1,
	EM4x05              =   2,
	EM4x50              =   3,
	HITAG1_S            =   4,
	HITAG2              =   5,
	TI_RFID_SYSTEMS     =   6,
	Q5                  =   7
}

/// <summary>High Frequency Tag Type</summary>
public enum TAG_TYPE_HF
{
	ISO_14443_TYPE_A    =   0,
	ISO_14443_TYPE_B    =   1,
	ICODE_UID           =   2,
	ICODE_EPC           =   3,
	ICODE               =   4,
	SR176               =   5,
	/// <summary>
	/// The numbering differs from TAG_TYPE_LF, where the same "activate all" idea is 0, so a
	/// numeric tag type only has meaning together with the active band.
	/// </summary>
	ACTIVATE_ALL_TAG	=	6,
	ISO_15693			=   7,
}
#endregion

/// <summary>Mode for reading data</summary>
public enum READ_MODE
{
	READ_ASYNC,
	READ_SYNC,
	READ_CONTINUOUS
}

/// <summary>The combination mode of data</summary>
public enum RESULT_MODE
{
	MODE_HEX,
	MODE_DEC,
	MODE_CHAR
}

/// <summary>State sound and vibrator When reading data</summary>
public enum STATE_SOUND
{
	STATE_MSG,
	STATE_READ,
	STATE_WRITE
}

#region RFID_TYPE/SOUND_MODE
/// <summary>Frequency Type</summary>
public enum RFID_TYPE
{
	/// <summary>
	/// Open and GetRadioType cast the native integer straight into this enum; an integer outside
	/// 0..2 still casts without error and gives an unnamed value.
	/// </summary>
	RFID_LF = 0,
    RFID_HF,
	RFID_NOTHING
};
	
/// <summary>Sound mode</summary>
public enum SOUND_MODE
{
	/// <summary>
	/// SoundPlay sends (Int32)sound, so the member order sets the codes 0 to 5; reordering members
	/// changes which sound or vibration is requested.
	/// </summary>
	SOUND_NO,
	SOUND_1,
	SOUND_2,
	SOUND_3,
	VIB_1,
	VIB_2,
}
#endregion

/// <summary>Control Temperature sensitive Tag Using LH270x</summary>
class RFIDTempSens
{
    // DLL Import
	[DllImport("RFID.dll")]
    private static extern int RFID_TempInitTag();
	
	[DllImport("RFID.dll")]
    private static extern int RFID_TempGetLogState(ref LOGSTATE stState);
	
	[DllImport("RFID.dll")]
    private static extern int RFID_TempGetTimerState(ref Int32 bStart, ref UInt32 nTime);
	
	[DllImport("RFID.dll")]
	private static extern int RFID_TempGetLogStateEx(ref LOGSTATE stState);
	
	[DllImport("RFID.dll")]
    private static extern int RFID_TempSetLogMode(int nlogMode, UInt32 dwUpperLimit, UInt32 dwLowerLimit);
	
	[DllImport("RFID.dll")]
    private static extern int RFID_TempSetLogTimer(UInt32 dwStandbyTime, UInt16 wInterval);

	[DllImport("RFID.dll")]
    private static extern int RFID_TempStartLog(UInt32 time);

	[DllImport("RFID.dll")]
    private static extern int RFID_TempSetPassive();

	[DllImport("RFID.dll")]
    private static extern UInt32 RFID_TempReadSingleBlock(int nBlockNumber);
	
	[DllImport("RFID.dll")]
    private static extern int RFID_TempReadMultiBlock(int nStartBlockNumber, int nNumberOfBlock, UInt32[] nContents);

	// Define
	public const int D_MAX_BLOCKS	= 0xf0;
	public const int D_LOGMODE_ALL	= 1;
	public const int D_READERFIELD	= 19760506;
	public const int D_SPACE		= 0x2;
	
	/// <summary>
	/// Members take the implicit values 0 to 7, and every RFID_ERROR-returning wrapper casts the
	/// native int directly, so this order must match the native codes; ERROR_RFID_NONE is 0.
	/// </summary>
	public enum RFID_ERROR
	{
		ERROR_RFID_NONE,
		READ_NONE,
		READ_SERIAL,
		READ_SERIAL_DATA,
		WRITE_NONE,
		WRITE_DATA,
		ERROR_NOTAG,
		ERROR_ETC
	}
	
	#region LogState struct
	/// <summary>
	/// Passed by ref to the native log-state calls, which fill it in place, so field order and
	/// types define the layout those calls write; adding, removing, reordering or retyping a field
	/// changes what each field receives.
	/// </summary>
	public struct LOGSTATE
	{
		public Int16	iCalTemp1;		// First Calibration Value in 0.1 Kelvin
		public Int16	iCalTemp2;		// Second Calibration Value
		public UInt16	dwCal1;		// Calibration Data 1 (Ticks)
		public UInt16	dwCal2;		// Calibration Data 2 (Ticks)
		public UInt32	ddStartTime;			// Time Of Starting logging
		public UInt16	dwInterval;	// Measurement Interval in Time Mode and Resolution in Ticks in temperature controlled mode
		public UInt32	ddStandbyTime;
		public byte	dbMode;		// Operational Mode: Logging Mode (All,Range, Security-All, Temperature Controlled)
		public byte	dbBatMessung;
		public UInt16	dwHiLimit;		// Upper Limit in 0.1 Kelvin (Range mode) or 1/10 of ticks (time mode and security mode)
		public UInt16	dwLoLimit;		// Lower Limit in 0.1 Kelvin (Range mode) or 1/10 of ticks (time mode and security mode)
		public bool	bCyclic;			// Never stop logging unattended and overwrite oldest measurements when datalog is full
		public bool	bDummy1;
		public UInt16	dwLogNumber;	// Total number of measurements written
		public byte	dbOverwrites;	// Number of overwrites -1
		public byte	dbLogPointer;			// Never used - use dwLogNumber
		public bool	bDummy2;
		public bool	bDummy3;
		public bool	bStop;			// Recording stopps because of user intervention
		public UInt32	ddBlock05;
		public UInt32	ddBlock06;
		public UInt32	ddBlock07;
		public UInt32	ddBlock08;
		public UInt32	ddBlock09;
		public UInt32	ddBlock0A;
		public UInt32	ddBlock0B;
		public UInt32	ddBlock0C;
	}
	#endregion
	
	// Func
	public RFID_ERROR InitTag()
	{
		return (RFID_ERROR)RFID_TempInitTag();
	}

	public RFID_ERROR GetLogState(ref LOGSTATE state)
	{
		return (RFID_ERROR)RFID_TempGetLogState(ref state);
	}

	public RFID_ERROR	GetLogStateEx(ref LOGSTATE state)
	{
		return (RFID_ERROR)RFID_TempGetLogStateEx(ref state);
	}
	
	/// <summary>
	/// The native call reports the timer flag as an Int32; it is received in a local and converted,
	/// so any nonzero value becomes true.
	/// </summary>
	public RFID_ERROR GetTimerState(ref Boolean bStart, ref UInt32 nTime)
	{
		Int32		bStart_ = 0;

		RFID_ERROR result = (RFID_ERROR)RFID_TempGetTimerState(ref bStart_, ref nTime);
		bStart = Convert.ToBoolean(bStart_);
		return result;
	}

	public RFID_ERROR SetLogMode(Int32 nLogMode, UInt32 nUpperLimit, UInt32 nLowerLimit)
	{
		return (RFID_ERROR)RFID_TempSetLogMode(nLogMode, nUpperLimit, nLowerLimit);
	}

	public RFID_ERROR SetLogTimer(UInt32 nStandbyTime, UInt16 nInterval)
	{
		return (RFID_ERROR)RFID_TempSetLogTimer(nStandbyTime, nInterval);
	}

	public RFID_ERROR StartLog(UInt32 time)
	{
		return (RFID_ERROR)RFID_TempStartLog(time);
	}
	
	public RFID_ERROR SetPassive()
	{
		return (RFID_ERROR)RFID_TempSetPassive();
	}
	
	/// <summary>
	/// Returns the raw block word with no error code, so a failed read cannot be told apart from
	/// real block content here.
	/// </summary>
	public UInt32 ReadSingBlock(int nBlockNumber)
	{
		return RFID_TempReadSingleBlock(nBlockNumber);
	}

	/// <summary>
	/// The caller allocates nContents and passes it to the native call for filling, so it needs at
	/// least nNumberOfBlock entries; D_MAX_BLOCKS gives the block limit defined by this class.
	/// </summary>
	public RFID_ERROR ReadMultipleBlock(int nStartBlockNumber, int nNumberOfBlock, UInt32[] nContents)
	{
		return (RFID_ERROR)RFID_TempReadMultiBlock(nStartBlockNumber, nNumberOfBlock, nContents);
	}
	
	/// <summary>
	/// Interpolates linearly through the calibration points (dwCal1, iCalTemp1) and (dwCal2,
	/// iCalTemp2), which are in 0.1 K, and divides by 10 to return whole units. Example: cal 1000
	/// ticks at 2931 and 2000 at 3031 gives deltaTick 1000, deltaTemp 100 and newOffset 2,831,000.
	/// For nTicks 1500, (150,000 + 2,831,000) / 10,000 = 298.1.
	/// </summary>
	public float ConvertTicksToTemp(LOGSTATE logstate, UInt16 nTicks)
	{
		// Declare
		Int32	deltaTick;
		Int32	deltaTemp;
		Int32	newOffset;
		float	result = 0;

		deltaTick = logstate.dwCal2 - logstate.dwCal1;
		deltaTemp = logstate.iCalTemp2 - logstate.iCalTemp1;
		// All terms stay in Int32 until the final division, so the fraction is only formed when
		// the result is converted to float.
		newOffset = logstate.iCalTemp1 * logstate.dwCal2 - logstate.iCalTemp2 * logstate.dwCal1;
		
		// Returns 0 when both calibration tick counts are equal (there is no slope) or when nTicks
		// is 0.
		if(deltaTick != 0 && 0 < nTicks)
		{
			result = (float)(deltaTemp * nTicks + newOffset) / (float)(deltaTick * 10);
		}
		
		return result;
		
	}
	
	/// <summary>
	/// Inverse of ConvertTicksToTemp: nTemp is in whole units and is scaled by 10 back to 0.1 K.
	/// With the same calibration, nTemp 298 gives (2,980,000 − 2,831,000) / 100 = 1490 ticks, which
	/// matches 1000 + (2980 − 2931) × 10.
	/// </summary>
	public float ConvertTempToTicks(LOGSTATE logstate, UInt16 nTemp)
	{
		// Declare
		float	result	= 0;
		Int32	deltaTick	= logstate.dwCal2 - logstate.dwCal1;
		Int32	newOffset = -logstate.iCalTemp1 * logstate.dwCal2 + logstate.iCalTemp2 * logstate.dwCal1;
		Int32	deltaTemp = logstate.iCalTemp2 - logstate.iCalTemp1;
		
		// Returns 0 when both calibration temperatures are equal.
		if(deltaTemp != 0)
		{
			result = (float)(10 * nTemp * deltaTick + newOffset) / (float)deltaTemp;
		}

		return result;
	}
}

/// <summary>Control TagIt Tag</summary>
public class RFIDTagIt
{
    #region DLL Import
    [DllImport("RFID.dll")]
    private static extern int RFID_TagItInventory(StringBuilder tzUID);

    [DllImport("RFID.dll")]
    private static extern int RFID_TagItReadBlock(int nBlockNo, StringBuilder tzBlockData);

    [DllImport("RFID.dll")]
    private static extern int RFID_TagItWriteBlock(int nBlockNo, string strWriteBlockData, StringBuilder strWriteResult);
    #endregion

    #region Func
    /// <summary>
    /// Any nonzero native result counts as success; the UID text is written into the caller's
    /// strUID buffer.
    /// </summary>
    public Boolean Inventory(StringBuilder strUID)
    {
        return Convert.ToBoolean(RFID_TagItInventory(strUID));
    }

    /// <summary>
    /// As with Inventory, a nonzero native result is true, and the block text arrives in
    /// strBlockData.
    /// </summary>
    public Boolean ReadBlock(Int32 nBlockNo, StringBuilder strBlockData)
    {
        return Convert.ToBoolean(RFID_TagItReadBlock(nBlockNo, strBlockData));
    }

    public Boolean WriteBlock(Int32 nBlockNo, String strWriteBlockData, StringBuilder strWriteResult)
    {
        return Convert.ToBoolean(RFID_TagItWriteBlock(nBlockNo, strWriteBlockData, strWriteResult));
    }
    #endregion
}

public class RFIDMessage
{
    public delegate void RFID_PowerResumeDelegate();
    /// <summary>
    /// The event uses explicit accessors over this private delegate so that OnPowerResume can
    /// invoke the combined handler list directly.
    /// </summary>
    private RFID_PowerResumeDelegate	m_delegate;				
    public event RFID_PowerResumeDelegate ResumeFunc
    {
      add {m_delegate	+=   value;}
      remove{m_delegate	-=   value;}
    }
	
    // Message Window
    private RfidPowerMessageWindow		m_MsgWindow;


	public RFIDMessage()
	{
        // The window is created with a back-reference to this object and kept in a field, so it
        // lives as long as this RFIDMessage and can route messages to it.
        m_MsgWindow = new RfidPowerMessageWindow(this);
	}

	internal void OnPowerResume()
	{
        // When no handler is subscribed, a resume message is ignored.
        if (m_delegate != null)
            m_delegate();
	}
}

class RfidPowerMessageWindow : MessageWindow
{
    protected const int WM_PBT_RESUME	= 0x0904;
	
    private RFIDMessage m_RfidClass;

    public RfidPowerMessageWindow(RFIDMessage container)
    {
		m_RfidClass = container;
    }

    /// <summary>
    /// When a message matching WM_PBT_RESUME arrives, the subscribed handlers run synchronously on
    /// the window's message thread before default processing.
    /// </summary>
    protected override void WndProc(ref Message m)
    {
		switch( m.Msg )
		{
		case WM_PBT_RESUME:
			m_RfidClass.OnPowerResume();
			break;
		}

		// Every message, including resume, still goes to the base window procedure, so default
		// handling is preserved.
		base.WndProc(ref m);
	}
}

public class RFIDCommon
{
    private const Int32 MAX_CHAR = 512;

    // Net library version (YYYY-MM-DD)
    private const String m_strNetVersion = "1.1.0 (2012-09-20)";
	
	#region DLL Import
	[DllImport("RFID.dll")]
    private static extern int RFID_Open();

    [DllImport("RFID.dll")]
    private static extern int RFID_GetType();

    [DllImport("RFID.dll")]
    private static extern int RFID_Close();

    [DllImport("RFID.dll")]
    private static extern int RFID_PowerSupply(int bOn);

	[DllImport("RFID.dll")]
    private static extern int RFID_SelectTag(StringBuilder strSerial);

    [DllImport("RFID.dll")]
    private static extern int RFID_HighSelectTag(StringBuilder strSerial);

	[DllImport("RFID.dll")]
    private static extern char RFID_LoginTag(string strLogin);
    
	[DllImport("RFID.dll")]
    private static extern int RFID_ReadBlock(string strBlock, StringBuilder strOutData);
	
	[DllImport("RFID.dll")]
    private static extern int RFID_WriteBlock(string strBlock, string strInData, StringBuilder strOutData);

    [DllImport("RFID.dll")]
    private static extern void RFID_SetAntenna(int bSet);

    [DllImport("RFID.dll")]
    private static extern int RFID_SetTagType(int nType);

    [DllImport("RFID.dll")]
    private static extern int RFID_GetTagType();

    [DllImport("RFID.dll")]
    private static extern int RFID_GetVersion(StringBuilder strFwVersion, StringBuilder strReaderDll, StringBuilder strRfidDllVersion);

    [DllImport("RFID.dll")]
    private static extern int RFID_EnableMultiTag(int bEnable);

    [DllImport("RFID.dll")]
    private static extern void RFID_SendReadMultiTag();
    
	[DllImport("RFID.dll")]
    private static extern void RFID_SendTransferCommand(string strData);

    [DllImport("RFID.dll")]
    private static extern int RFID_GetData([MarshalAs(UnmanagedType.LPWStr)] StringBuilder strData);

    [DllImport("RFID.dll")]
    private static extern void RFID_ReadMultiBlock(string strStartBlock, string strNumBlock, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder strData);

    [DllImport("RFID.dll")]
    private static extern void RFID_WriteMultiBlock(string strStartBlock, string strNumBlock, string strWriteData, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder strOut);

    [DllImport("RFID.dll")]
    private static extern int RFID_SendContinuousRead(int bStart);

	[DllImport("RFID.dll")]
    private static extern void RFID_SendCommandGetData(String strCommand, String strInputData, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder strOutputData);

	[DllImport("RFID.dll")]
    private static extern void RFID_SendCommand(string strCommand, string strData);

    [DllImport("RFID.dll")]
    private static extern int RFID_CheckResult(String tzInputResult, StringBuilder tzOutputResult);

    [DllImport("RFID.dll")]
    private static extern int RFID_SoundPlay(int nSound);

    [DllImport("RFID.dll")]
    private static extern void RFID_GetTagTypeToString(StringBuilder tzTagType);
	#endregion
	
	#region Func

    /// <summary>
    /// The native return is read as the detected radio band and cast to RFID_TYPE, with the same
    /// unchecked cast as GetRadioType.
    /// </summary>
    public RFID_TYPE Open()
    {
        return (RFID_TYPE)RFID_Open();
    }

    public RFID_TYPE GetRadioType()
    {
        return (RFID_TYPE)RFID_GetType();
    }

    public Boolean Close()
    {
        return Convert.ToBoolean(RFID_Close());
    }

    /// <summary>
    /// Unlike most wrappers here, success means the native result is exactly 1; any other value,
    /// including other nonzero ones, gives false.
    /// </summary>
    public Boolean PowerSupply(Boolean bOn)
    {
		Int32	on;
		if(bOn)
		{
            on = 1;
		}
		else
		{
            on = 0;
		}
		
        Int32 nResult = RFID_PowerSupply(on);
        if (nResult == 1)
        {
            return true;
        }
        return false;
    }

    public Boolean SelectTag(StringBuilder strSerial)
    {
		return Convert.ToBoolean(RFID_SelectTag(strSerial));
    }
	
	public Boolean HighSelectTag(StringBuilder strSerial)
	{
		return Convert.ToBoolean(RFID_HighSelectTag(strSerial));
	}
    
	/// <summary>
	/// The native char result is returned unchanged and is not converted to a Boolean.
	/// </summary>
	public char LoginTag(String strLogin)
    {
		return RFID_LoginTag(strLogin);
    }

    public Boolean ReadBlock(String strBlock, StringBuilder strData)
    {
        return Convert.ToBoolean(RFID_ReadBlock(strBlock, strData));
    
    }

    public Boolean WriteBlock(String strBlock, String strInData, StringBuilder strOutData)
    {
        return Convert.ToBoolean(RFID_WriteBlock(strBlock, strInData, strOutData));
    }

    public void SetAntenna(Boolean bOn)
    {
        // Convert.ToInt32 maps true to 1 and false to 0 for the native flag.
        RFID_SetAntenna(Convert.ToInt32(bOn));
    }

    public Int32 SetTagType(Int32 Type)
    {
        return RFID_SetTagType(Type);
    }

    public Int32 GetTagType()
    {
        return RFID_GetTagType();
    }

    public Boolean GetVersion(StringBuilder strFwVersion, StringBuilder strReaderDllVersion, StringBuilder strRfidDllVersion)
    {
        return Convert.ToBoolean(RFID_GetVersion(strFwVersion, strReaderDllVersion, strRfidDllVersion));
    }

    public Boolean GetVersion2(StringBuilder strFwVersion, StringBuilder strReaderDllVersion, StringBuilder strRfidDllVersion, StringBuilder strRfidNetDllVersion)
    {
        // The managed library version is appended even when the native version query fails, and it
        // is added after any text already in strRfidNetDllVersion.
        Boolean bRet = GetVersion(strFwVersion, strReaderDllVersion, strRfidDllVersion);
		strRfidNetDllVersion.Append(m_strNetVersion);
        return bRet;
    }
    
	public Boolean EnableMultiTag(Boolean bEnable)
    {
        // The flag is sent as 1 or 0, and any nonzero native result is read as success.
        return Convert.ToBoolean(RFID_EnableMultiTag(Convert.ToInt32(bEnable)));
    }

    public void SendReadMultiTag()
    {
        RFID_SendReadMultiTag();
    }

    public void	SendTransferCommand(string strData)
    {
        RFID_SendTransferCommand(strData);
    }

	public void SendCommand(string strCommand, string strData)
    {
        RFID_SendCommand(strCommand, strData);
    }

    /// <summary>
    /// The buffer is declared as a wide string (LPWStr) on the native signature, so the data comes
    /// back as Unicode text.
    /// </summary>
    public Boolean GetData(StringBuilder strData)
    {
        return Convert.ToBoolean(RFID_GetData(strData));
    }

    /// <summary>
    /// Sends a command and receives its reply into strOutputData in one call; there is no status
    /// value, so success has to be judged from the output text.
    /// </summary>
    public void SendCommandGetData(string strCommand, string strInputData, StringBuilder strOutputData)
    {
		RFID_SendCommandGetData(strCommand, strInputData, strOutputData);
    }
    
    /// <summary>
    /// Block start and count are passed as strings, and there is no return value, so the caller
    /// only gets strOutData to inspect.
    /// </summary>
    public void ReadMultiBlock(string strStartBlock, string strNumBlock, StringBuilder strOutData)
    {
        RFID_ReadMultiBlock(strStartBlock, strNumBlock, strOutData);
    }
    
    public void WriteMultiBlock(string strStartBlock, string strNumBlock, string strWriteData, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder strOutData)
    {
        RFID_WriteMultiBlock(strStartBlock, strNumBlock, strWriteData, strOutData);
    }

    /// <summary>
    /// true starts and false stops continuous reading; a nonzero native result is read as success.
    /// </summary>
    public Boolean SendContinuousRead(Boolean bStart)
    {
        return Convert.ToBoolean(RFID_SendContinuousRead(Convert.ToInt32(bStart)));
    }

    /// <summary>
    /// Passes a raw result string to the native checker, which writes its interpretation into
    /// strOutputResult; a nonzero return is true.
    /// </summary>
    public Boolean CheckResult(String strInputResult, StringBuilder strOutputResult)
    {
		return Convert.ToBoolean(RFID_CheckResult(strInputResult, strOutputResult));
    }

    public Boolean SoundPlay(SOUND_MODE sound)
    {
		// The enum is cast to its integer code, so the SOUND_MODE member order decides what is
		// played.
		return Convert.ToBoolean(RFID_SoundPlay((Int32)sound));
    }

    public void GetTagTypeToString(StringBuilder strTagType)
    {
        RFID_GetTagTypeToString(strTagType);
    }
	#endregion
}

}
