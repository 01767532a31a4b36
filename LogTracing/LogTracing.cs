using System;
using System.IO;

/// <summary>
/// This class is a full independent utility class managing log tracing file.
/// The public variable refID: is just here for convenience to log tracing in the calling code.
/// This refID still has to be managed out of this class. As an instance, it could be REFID parameter
/// from TELBEVAN web API calling request.
/// If the log folder cannot be set, the error message is sent to console.
/// <summary>

public class LogTracing
{
	//Path to log file folder
	private string _logFolder;

	//Prefix to log file name
	private string _logPrefixeFileName;

	//Last error text if exists
	public string lastError;

	//Is log tracing set
	private bool _logTracingInitialised = false;

	//Have one file by day?
	private bool _oneFileByDay = true;

	//Log line separator
	private string _logSeparator = "\t";

	//Log file extension
	private string _logExtensionFile = ".log";

	//Refrence: typically SQLServer REFID, Oracle ID 
	public string refID = "0";




	/// <summary>
	/// Constructor
	/// By default one file by day is created
	/// The file name is like yyyyMMdd.log
	/// refID public variable set to "0"
	/// <param name="pathFolder" > Log file folder </param>
	/// <summary>
	public LogTracing(string pathFolder)
	{
		_logTracingInitialised = setFolder(pathFolder);
		_logPrefixeFileName = "";
	}

	/// <summary>
	/// Constructor
	/// By default one file by day is created
	/// The file name is like: <prefix>_yyyyMMdd.log
	/// refID public variable set to "0"
	/// <param name="pathFolder"> Log file folder </param>
	/// <param name="prefixeFileName"> Prefix of the file name </param>
	/// <summary>
	public LogTracing(string pathFolder, string prefixeFileName)
	{
		_logTracingInitialised = setFolder(pathFolder);
		// This overload always adds "_", even when the prefix is empty, giving "_yyyyMMdd.log". A
		// null prefix throws.
		_logPrefixeFileName = prefixeFileName.Trim() + "_";
	}

	/// <summary>
	/// Constructor
	/// If oneFileByDay is false, all log are appended to one unique file named <prefix>.log or log.log 
	/// if prefix is empty
	/// refID public variable set to "0"
	/// <param name="pathFolder"> Log file folder </param>
	/// <param name="prefixeFileName"> Prefix of the file name </param>
	/// <param name="oneFileByDay"> No file by day if false </param>
	/// <summary>
	public LogTracing(string pathFolder, string prefixeFileName, bool oneFileByDay)
	{
		_logTracingInitialised = setFolder(pathFolder);
		_logPrefixeFileName = prefixeFileName.Trim();
		_oneFileByDay = oneFileByDay;
		// The underscore is added only for dated names, so a single file is "<prefix>.log" rather
		// than "<prefix>_.log".
		if ((_oneFileByDay) && (_logPrefixeFileName.Length > 0))
			_logPrefixeFileName += "_";
	}

	/// <summary>
	/// Check folder path and build the full path
	/// <param name="pathFolder"> Log file folder </param>
	/// <returns> False is exception</returns>
	/// <summary>
	private bool setFolder(string pathFolder)
	{
		try
		{
			// If creation fails, the error goes only to the console, the initialised flag stays
			// false, and _logFolder stays null. Trace then writes nothing and returns 1.
			if (!Directory.Exists(pathFolder))
			{
				//Try to create folder if not exists
				Directory.CreateDirectory(pathFolder);
			}

			_logFolder = Path.GetFullPath(pathFolder);
		}
		catch (Exception exc)
		{
			Console.WriteLine(exc.Message);
			return false;
		}
		return true;
	}


	/// <summary>
	/// Set log file line separator
	/// <param name="value"> string </param>
	/// <summary>
	public string separator
	{
		get { return _logSeparator; }
		set { _logSeparator = value; }
	}

	/// <summary>
	/// Set log file extension
	/// <param name="value"> string </param>
	/// <summary>
	public string extensionFile
	{
		get { return _logExtensionFile; }
		set
		{
			// Any dot counts, so "txt" becomes ".txt" and "a.b" is kept unchanged. A null value
			// throws here.
			if (value.IndexOf(".") > -1)
				_logExtensionFile = value;
			else
				_logExtensionFile = "." + value;
		}
	}



	/// <summary>
	/// Get log file full path based on folder, prefix, date and extension
	/// <returns> Returns the complete log file path </returns>
	/// <summary>
	private string getLogFileFullPath()
	{
		// Paths use a literal backslash, so they assume a Windows separator. The date comes from
		// UTC, so a day's file rolls over at UTC midnight rather than local midnight, e.g.
		// "app_20240131.log".
		if (_oneFileByDay) //File by day
			return _logFolder + "\\" + _logPrefixeFileName + DateTime.UtcNow.ToString("yyyyMMdd") + _logExtensionFile;
		else
		if (_logPrefixeFileName != "")
			return _logFolder + "\\" + _logPrefixeFileName + _logExtensionFile;
		else
			return _logFolder + "\\log" + _logExtensionFile;
	}

	/// <summary>
	/// Trace a message in the log file, optionally in a section.
	/// If in a section, first a line is written as "********** <Section> **********"
	/// Then the message line is added with date time in ISO 8601 format
	/// <param name="msg"> Message to trace</param>
	/// <param name="Section"> Optional section (if empty, no section line) </param>
	/// <returns> 0 if log done, 1 if exception</returns>
	/// <summary>
	public int Trace(string msg, string Section)
	{
		lastError = "";
		if (!_logTracingInitialised)
		{
			lastError = "Log folder not set";
			return 1;
		}
		StreamWriter logFile = null;
		try
		{
			// Each call opens, appends and closes the file, so no handle is held between calls.
			// Two instances writing to the same file can still collide, and that shows up only as
			// a return of 1.
			logFile = File.AppendText(getLogFileFullPath());
			// The section and message are compared with an empty string only, so a null Section
			// still writes a header line with nothing between the stars.
			if (Section != "")
			{
				logFile.WriteLine("********** " + Section + " **********");
			}
			if (msg != "")
				logFile.WriteLine(DateTime.UtcNow.ToString("O") + separator + msg);

			logFile.Close();
			return 0;
		}
		catch (Exception exc)
		{
			lastError = exc.Message;
		}
		finally
		{
			// Close is also called on the success path. Calling it again here on an already closed
			// writer is harmless, and it guarantees the handle is released when WriteLine throws.
			if (logFile != null)
				logFile.Close();
		}
		return 1;
	}


	/// <summary>
	/// Trace a messsage without section. Same as calling
	/// the method with section empty
	/// <param name="msg"> Message to trace</param>
	/// <summary>
	public void Trace(string msg)
	{
		Trace(msg, "");
	}
}
