using System;
using DraraVan.Utilities;

namespace TelmeTro.ErrorsAndReporting
{
	#region SubReporter
	/// <classdesc>
	/// Provides a mechanism for a sub-component of an ActivityReporter to permit creation of
	/// sequential Steps.
	/// </classdesc>
	public class SubReporter : IActivityReporter, IDisposable
	{
		#region Delegates
		public delegate void AddStepCallback(string message);
		public delegate void SetMessageCallback(string message);
		#endregion

		#region Internals
		AddStepCallback _addStep;
		SetMessageCallback _setMessage;
		#endregion

		#region Constructors
		/// <constructor />
		public SubReporter(AddStepCallback addStep, SetMessageCallback setMessage)
		{
			_addStep = addStep;
			_setMessage = setMessage;
		}
		#endregion

		#region Public API - Look Like ActivityReporter
		/// <summary>
		/// Reads always return an empty string; only writes are forwarded, to the set-message
		/// callback.
		/// </summary>
		public string Message
		{
			get
			{
				return "";
			} 
			set
			{
				// Callback failures are logged and swallowed so that reporting can never break the
				// caller's work.
				try
				{
                    if (_setMessage != null)
                    {
                        _setMessage(value);
                    }
				}
				catch (Exception ex)
				{
					Logging.LogException(ex, "Error setting Message in SubReporter.");
				}
			}
		}
		public void AddStep(string message)
		{
			try
			{
			    if (_addStep != null)
                {
                    _addStep(message);
                }
			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Error in SubReporter AddStep.");
			}
		}
		#endregion

		/// <summary>
		/// After Dispose both callbacks are null, so later AddStep or Message writes do nothing.
		/// </summary>
		public void Dispose()
		{
			_addStep = null;
			_setMessage = null;
		}
	}
	#endregion

	#region GALVOMEXLogReporter
	/// <classdesc>
	/// Singleton class that provides TSSWComm and ObvaRex code a way to report logging and
	/// status information without having a circular reference back to the SharePoint syncing
	/// code itself.
	/// 
	/// The primary use for this SubReporter is so that utility method in TSSWComm can log information
	/// via the Logging methods of that utility component without having to know about how to log or
	/// even the Logging class. It's a decoupling mechanism of API calls.
	/// </classdesc>
	public class GALVOMEXLogReporter
	{
		#region Singleton Stuff
		static GALVOMEXLogReporter _instance;
		#endregion

		SubReporter _subReporter;

		#region Private Constructor
		/// <constructor />
		private GALVOMEXLogReporter()
		{
			_subReporter = new SubReporter(addStep, setMessage);
		}
		#endregion 

		#region SubReporter Instance
		public SubReporter LogSubReporter
		{
			get { return _subReporter; }
		}
	
		public static SubReporter SubReporter
		{
			get { return Instance.LogSubReporter; }
		}
		#endregion
		#region Internals
		/// <summary>
		/// Steps and messages both end up as plain log lines prefixed with "GALVOMEX: ".
		/// </summary>
		void addStep(string message)
		{
			Logging.Log("GALVOMEX: " + message);
		}
		void setMessage(string message)
		{
			Logging.Log("GALVOMEX: " + message);
		}
		#endregion
		#region Static Instance Methods
		/// <instance_property>
		/// Provides access to the GALVOMEXLogReporter singleton.
		/// </instance_property>
		public static GALVOMEXLogReporter Instance
		{
			get
			{
				return getInstance();
			}
		}
		/// <protected_method>
		/// Gets the <see cref="GALVOMEXLogReporter">GALVOMEXLogReporter</see> singleton.
		/// </protected_method>
		private static GALVOMEXLogReporter getInstance()
		{
			if (_instance == null)
			{
				_instance = new GALVOMEXLogReporter();
			}
			return _instance;
		}
		#endregion
	}
	#endregion
}
