/*
 * Writes the application's activity log to a single text file through a shared static writer. The
 * writer is created by Initialize and released by Shutdown. Every write goes through Log, which
 * only writes when the standard-log setting is on, logging is active and a writer exists;
 * otherwise calls are silently ignored. Exceptions are formatted with their message and stack
 * trace. The entry and exit helpers use the call stack to name the calling method automatically.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Reflection;





namespace TelmeTro
{
	/// <summary>Implements logging.</summary>
	public sealed class Logging
	{
    public const string GALVOMEXPrefix = "GALVOMEX:";

    /// <summary>
    /// Cleared when initialization fails. Because Initialize(string) also requires it, a failed
    /// initialization prevents any later re-initialization, and those later calls return true
    /// without doing anything.
    /// </summary>
    private static bool sLogActive = true;
    /// <summary>
    /// Holds the directory first and then the full file path; the Path property exposes whichever
    /// value it has.
    /// </summary>
    private static string sPath = null;
    private const string logFileName = "TelmeTro.log";
    private const string SPConnMsgPrefix = "SPAI Message:  ";
    private const string ExceptionMsgPrefix = "Exception Message:  ";
    private const string StackTracePrefix = "Stack Trace:";
    private const string LogSpacing = "\r\n\r\n";
    private const string EnteringMethodPrefix = "Entering Method: ";
    private const string ExitingMethodPrefix = "Exiting Method: ";
    private static TextWriter sTextWriter = null;

		/// <summary>Constructor for the Logging class</summary>
		public Logging()
		{
		}
    public static string Path
    {
      get { return sPath; }
    }

    public static bool Initialize()
    {
      bool success = true;
      try
      {
        // Any exception from resolving the directory is caught below and reported as false.
        string path = MMUtils.GetPath(MMUtils.SPAIDirectory.Logging);
        success = Initialize(path);
      }
      catch
      {
        success = false;
      }
      return success;
    }

    public static bool Initialize(string logFileDirPath)
    {
      bool success = true;
      // When the setting is off, nothing is opened and the method still returns true.
      if (Properties.Settings.Default.LogActivityToStandardLog && sLogActive)
      {
        sPath = logFileDirPath;

        try
        {
          if(!Directory.Exists(sPath))
          {
            Directory.CreateDirectory(sPath);
          }
          sPath = System.IO.Path.Combine(sPath, logFileName);

          // FileMode.Create truncates any existing log, so each initialization starts a fresh file;
          // the activity window may read it meanwhile.
          FileStream logFile = new FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.Read);
          // Synchronized wraps the writer so that calls from several threads do not interleave
          // within a line.
          sTextWriter = TextWriter.Synchronized(new StreamWriter(logFile));
          if (sTextWriter == null)
            sLogActive = false;
          else
            sLogActive = true;
        }
        catch(Exception ex)
        {
          success = false;
          UIMessaging.ShowErrorMsg("Error initializing MindManager for SharePoint logging. " + ex.Message);
          sLogActive = false;
        }
      }
      return success;
    }

    /// <summary>
    /// Flushes and closes the file; the finally block nulls the writer so that later Log calls are
    /// skipped. All errors are swallowed.
    /// </summary>
    public static void Shutdown()
    {
      try
      {
        if (sTextWriter != null)
        {
          try
          {
            sTextWriter.Flush();
            sTextWriter.Close();
          }
          finally
          {
            sTextWriter.Dispose();
            sTextWriter = null;
          }
        }
      }
      catch
      {
      }
    }

    public static void LogVerbose(string message)
    {
      Log(message);
    }

    public static void Log(string message)
    {
      if (Properties.Settings.Default.LogActivityToStandardLog && sLogActive && sTextWriter != null)
      {
        // Timestamps are converted to UTC and formatted with the current culture; the same line is
        // also passed to Utils.DebugWriteLine.
        sTextWriter.WriteLine(DateTime.Now.ToUniversalTime() + " " + message);
        Utils.DebugWriteLine(DateTime.Now.ToUniversalTime() + " " + message);
      }
    }

    /// <summary>
    /// Logs only when the check fails.
    /// </summary>
    public static void LogAssert(bool check, string message)
    {
      if (sLogActive && !check)
      {
        Log(message);
      }
    }

    public static void LogError(string message)
    {
      if (sLogActive)
      {
        Log(message);
      }
    }

    public static void LogException(Exception sysex)
    {
      LogException(sysex, "");
    }
    
    /// <summary>
    /// With an empty message the labelled message block is omitted; message must not be null,
    /// because its Length is read.
    /// </summary>
    public static void LogException(Exception sysex, string message)
    {
      try
      {
      	if (Properties.Settings.Default.LogActivityToStandardLog && sLogActive)
      	{
	        StringBuilder exceptionMsg = new StringBuilder();

	        if (message.Length > 0)
	        {
	          exceptionMsg.Append(SPConnMsgPrefix);
	          exceptionMsg.Append(message);
	          exceptionMsg.Append(LogSpacing);
	        }
	        exceptionMsg.Append(ExceptionMsgPrefix);
	        exceptionMsg.Append(sysex.Message);
	        exceptionMsg.Append(LogSpacing);
	        exceptionMsg.Append(StackTracePrefix);
	        exceptionMsg.Append(LogSpacing);
	        exceptionMsg.Append(sysex.StackTrace); 

	        Log(exceptionMsg.ToString());
      	}
      }
      catch(Exception ex)
      {
        // A failure while logging falls back to a MessageBox, so it is never silent.
        MessageBox.Show("Unable to log exception.  " + ex.Message);
      }
    }


    public static void EnteringMethod()
    {
      pEnteringMethod("");
    }

    public static void EnteringMethod(string message)
    {
      pEnteringMethod(message);
    }

    private static void pEnteringMethod(string message)
    {
      try
      {
        if (Properties.Settings.Default.LogActivityToStandardLog && sLogActive && sTextWriter != null)
        {

        	StackTrace stackTrace = new StackTrace();
        	// Frame 0 is this helper and frame 1 is the public EnteringMethod overload, so frame 2
        	// is the method that called it.
        	StackFrame stackFrame = stackTrace.GetFrame(2);
        	MethodBase methodBase = stackFrame.GetMethod();
        	if(message.Length > 0)
        	{
        		Log(EnteringMethodPrefix 
        		    + methodBase.DeclaringType.Name + "." + methodBase.Name
        		    + " [" + message + "]");
        	}
        	else
        	{
        		Log(EnteringMethodPrefix 
        		    + methodBase.DeclaringType.Name + "." + methodBase.Name);
        	}
        }
      }
      catch(Exception ex)
      {
        LogException(ex, "Error in pExitingMethod");
      }
    }

    public static void ExitingMethod()
    {
      pExitingMethod("");
    }

    /// <summary>
    /// Returns its argument so that it can wrap a return value; the result is logged as "True" or
    /// "False".
    /// </summary>
    public static bool ExitingMethod(bool result)
    {
      pExitingMethod(result.ToString());
      return result;
    }

    public static bool ExitingMethod(bool result, string message)
    {
      pExitingMethod(result.ToString() + " [" + message + "]");
      return result;
    }


    public static void ExitingMethod(string message)
    {
      pExitingMethod(message);
    }

    private static void pExitingMethod(string message)
    {
      try
      {
        if (Properties.Settings.Default.LogActivityToStandardLog && sLogActive && sTextWriter != null)
        {

        	StackTrace stackTrace = new StackTrace();
        	// Same frame depth as the entering helper: frame 2 is the caller of the public
        	// ExitingMethod overload.
        	StackFrame stackFrame = stackTrace.GetFrame(2);
        	MethodBase methodBase = stackFrame.GetMethod();
        	if(message.Length > 0)
        	{
        		Log(ExitingMethodPrefix 
        		    + methodBase.DeclaringType.Name + "." + methodBase.Name
        		    + " [" + message + "]");
        	}
        	else
        	{
        		Log(ExitingMethodPrefix 
        		    + methodBase.DeclaringType.Name + "." + methodBase.Name);
        	}
        }
      }
      catch(Exception ex)
      {
        LogException(ex, "Error in pExitingMethod");
      }
    }

    /// <summary>debugWriteLine passes output to Utils.DebugWriteLine
    /// if DEBUG is defined.  Otherwise it does nothing.
    /// </summary>
    /// <param name="lineOutput">Output to be written</param>
    [Conditional("DEBUG")]
    private static void debugWriteLine(string lineOutput)
    {
      Utils.DebugWriteLine(lineOutput);
    }
	}
}
