using System;
using System.Diagnostics;

namespace DraraVan.Utilities
{
	/// <summary>
	/// Writes the library's trace: method entry and exit, messages, errors and exceptions.
	/// </summary>
	public static class Logger
	{
		private static string caller()
		{
			var method = new StackFrame(2).GetMethod();
			return method == null ? "" : (method.DeclaringType == null ? "" : method.DeclaringType.Name + ".") + method.Name;
		}

		public static void EnteringMethod()
		{
			Trace.WriteLine("Entering " + caller(), "DraraVan");
		}

		public static void ExitingMethod()
		{
			Trace.WriteLine("Exiting " + caller(), "DraraVan");
		}

		/// <summary>
		/// Returns the value handed in, so a method can log and return in one statement.
		/// </summary>
		public static bool ExitingMethod(bool result)
		{
			Trace.WriteLine("Exiting " + caller() + " = " + result, "DraraVan");
			return result;
		}

		public static bool ExitingMethod(bool result, string reason)
		{
			Trace.WriteLine("Exiting " + caller() + " = " + result + ": " + reason, "DraraVan");
			return result;
		}

		public static void LogMessage(string message)
		{
			Trace.WriteLine(message, "DraraVan");
		}

		public static void LogError(string message)
		{
			Trace.TraceError(message);
		}

		public static void LogException(Exception ex)
		{
			Trace.TraceError(ex.ToString());
		}
	}
}
