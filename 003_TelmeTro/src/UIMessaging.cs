/*
 * Routes the program's message boxes through one class: every ShowEx overload fills in default
 * caption, buttons, icon, options and owner and forwards to the exception-based inShow, while
 * ShowMsg, ShowErrorMsg and AskYesNo forward to inShowMsg. inShow builds its text from optional
 * extra text plus the exception message. inShowMsg swaps a blank caption for the application name
 * from Utils.GetAppName and logs display failures instead of rethrowing them. Apart from these
 * paths the class offers a kernel32 beep, a fixed not-enabled notice and a modeless notification
 * through the host application's notifications dialog.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Elnerex.MindManager.Interop;

namespace TelmeTro
{
	/// <summary>
	/// This class controls all message box displays.  Makes consistency easier.
	/// </summary>
	public sealed class UIMessaging
	{
		#region Beep routines

		/// <summary>
		/// Win32 Beep takes a frequency in hertz and a duration in milliseconds, so the call below
		/// asks for a 500 Hz tone lasting half a second.
		/// </summary>
		[DllImport("kernel32.dll")]
		static extern bool Beep(int frequency, int duration);

		/// <summary>
		/// Beep is synchronous, so the caller waits out the half-second tone; the method returns
		/// null in every case.
		/// </summary>
		public static object MakeABeep()
		{
			UIMessaging.Beep(500, 500);
			return null;
		}

		#endregion Beep routines

		/// <summary>
		/// Standard message id used when any exception is thrown 
		/// </summary>
		public const string GeneralExceptionMsgID = "~~GeneralExceptionMsgID";

		/// <summary>
		/// Standard message id used when a non-fatal exception is thrown 
		/// </summary>
		public const string NonFatalExceptionMsgID = "~~ExceptionMsgID";

		/// <summary>
		/// Shows a fixed notice with no caption, icon or owner, and ignores which button the user
		/// presses.
		/// </summary>
		public static void NotEnabled()
		{
			MessageBox.Show("This feature is not yet enabled.");
		}

		#region Methods for showing exceptions

		/// <summary>
		/// Each ShowEx overload adds the arguments it lacks (empty extra text and caption, OK,
		/// Warning, first button, no options, no owner) and passes everything to the exception
		/// overload of inShow, so callers only supply what differs from those defaults.
		/// </summary>
		public static DialogResult ShowEx(Exception ex)
		{
			return UIMessaging.inShow(ex, "", "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText)
		{
			return UIMessaging.inShow(ex, addText, "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption)
		{
			return UIMessaging.inShow(ex, addText, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption, MessageBoxButtons buttons)
		{
			return UIMessaging.inShow(ex, addText, caption, buttons, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption, MessageBoxButtons buttons,
										  MessageBoxIcon icon)
		{
			return UIMessaging.inShow(ex, addText, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption, MessageBoxButtons buttons,
										  MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
		{
			return UIMessaging.inShow(ex, addText, caption, buttons, icon, defaultButton, 0, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption, MessageBoxButtons buttons,
										  MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options)
		{
			return UIMessaging.inShow(ex, addText, caption, buttons, icon, defaultButton, options, null);
		}

		public static DialogResult ShowEx(Exception ex, string addText, string caption, MessageBoxButtons buttons,
										  MessageBoxIcon icon, MessageBoxDefaultButton defaultButton,
										  MessageBoxOptions options, IWin32Window owner)
		{
			return UIMessaging.inShow(ex, addText, caption, buttons, icon, defaultButton, options, owner);
		}

		/// <summary>
		/// Goes through inShowMsg rather than inShow, so a failure to display is logged and comes
		/// back as DialogResult.Cancel rather than as an exception.
		/// </summary>
		public static DialogResult ShowErrorMsg(string message)
		{
			return UIMessaging.inShowMsg(message, "", Utils.GetAppName(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		#endregion Methods for showing exceptions

		#region Methods for displaying messages

		/// <summary>
		/// The empty caption passed here is replaced by the application name inside inShowMsg, so
		/// every ShowMsg overload that takes no caption still gets a titled box.
		/// </summary>
		public static DialogResult ShowMsg(string message)
		{
			return UIMessaging.inShowMsg(message, "", "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		public static DialogResult ShowMsg(string message, IWin32Window owner, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return UIMessaging.inShowMsg(message, "", "", buttons, icon, MessageBoxDefaultButton.Button1, 0, owner);
		}

		public static DialogResult ShowMsg(string message, IWin32Window owner)
		{
			return UIMessaging.inShowMsg(message, "", "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0, owner);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption)
		{
			return UIMessaging.inShowMsg(message, addText, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0, null);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption, MessageBoxButtons buttons)
		{
			return UIMessaging.inShowMsg(message, addText, caption, buttons, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0, null);
		}

		/// <summary>
		/// Yes is the default button and the caption is the application name; callers should test
		/// for DialogResult.Yes, because a box that fails to display returns Cancel, which is
		/// neither Yes nor No.
		/// </summary>
		public static DialogResult AskYesNo(string message, string addText)
		{
			return UIMessaging.inShowMsg(message, addText, Utils.GetAppName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1,
										  0, null);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return UIMessaging.inShowMsg(message, addText, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0, null);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,
											 MessageBoxDefaultButton defaultButton)
		{
			return UIMessaging.inShowMsg(message, addText, caption, buttons, icon, defaultButton, 0, null);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption, MessageBoxButtons buttons,
										   MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options)
		{
			return inShowMsg(message, addText, caption, buttons, icon, defaultButton, options, null);
		}

		public static DialogResult ShowMsg(string message, string addText, string caption, MessageBoxButtons buttons,
										   MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options, IWin32Window owner)
		{
			return inShowMsg(message, addText, caption, buttons, icon, defaultButton, options, owner);
		}

		/// <summary>
		/// Displays a modeless message to the user using the notifications dialog of the application.
		/// </summary>
		/// <param name="message"></param>
		public static void ShowInModelessMessage(string message)
		{
			try
			{
				// Errors from the host's notifications dialog are only logged; no message box is
				// shown in their place, so the user may see nothing.
				MMAppContext.Instance.MMApp.NotificationsDialog.ShowNotification(Res.SPModeless_Caption, message, MmNotificationsDialogOptions.mmNotificationsDialogOptionsDefault);
			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Error displaying modeless dialog");
			}
		}



		#endregion Methods for displaying messages

		#region Private data / helpers

		/// <summary>
		/// Selects which title GetTitle builds; General gives the bare application name, the two
		/// exception kinds append a suffix to it.
		/// </summary>
		private enum MessageType : int
		{
			/// <summary>
			/// A general message is one that uses just the name of the app in the title bar, and no other text.
			/// </summary>
			General = 0,

			Exception = 1,
			AppException = 2
		}

		/// <summary>
		/// Builds all three candidate titles first and then picks one; with an application name N,
		/// AppException gives "N Application Exception", Exception gives "N System Exception", and
		/// General or any unlisted value gives just N.
		/// </summary>
		private static string GetTitle(MessageType msgType)
		{
			string appName = Utils.GetAppName();
			string appExceptionTitle = appName + " Application Exception";
			string exceptionTitle = appName + " System Exception";

			string title = "";

			switch (msgType)
			{
				case MessageType.General:
					title = appName;
					break;

				case MessageType.AppException:
					title = appExceptionTitle;
					break;

				case MessageType.Exception:
					title = exceptionTitle;
					break;

				default:
					title = appName;
					break;
			}

			return title;
		}

		#endregion Private data / helpers

		#region Mediary methods to VB app

		/// <summary>
		/// Uses ex.Message alone when addText is null or empty; otherwise joins them with two
		/// spaces, so "Save failed." and "Access denied." become "Save failed.  Access denied.". A
		/// null ex throws here, since nothing catches it.
		/// </summary>
		private static DialogResult inShow(Exception ex, string addText, string caption, MessageBoxButtons buttons,
											   MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options,
											   IWin32Window owner)
		{
			string msg = string.Empty;

			if (Utils.IsBlank(addText))
			{
				msg = ex.Message;
			}
			else
			{
				msg = addText + "  " + ex.Message;
			}

			// The box is modal with an OK button and a warning icon, and the method then reports
			// DialogResult.OK.
			MessageBox.Show(owner, msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return System.Windows.Forms.DialogResult.OK;
		}

		private static DialogResult inShow(string msgID, Assembly assemblyToUse, bool use, string addText, string caption,
											   MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton,
											   MessageBoxOptions options, IWin32Window owner)
		{
			return System.Windows.Forms.DialogResult.OK;
		}

		private static DialogResult inShowMsg(string msg, string addText, string caption, MessageBoxButtons buttons,
											  MessageBoxIcon icon, MessageBoxDefaultButton defaultButton,
											  MessageBoxOptions options, IWin32Window owner)
		{
			// Starts as Cancel so that, if MessageBox.Show throws, the caught path still returns a
			// defined result.
			DialogResult result = DialogResult.Cancel;

			try
			{
				// Only a null or empty caption counts as blank; a caption of spaces is kept as
				// given.
				if (Utils.IsBlank(caption))
				{
					caption = Utils.GetAppName();
				}
				// Message and extra text are joined with one space even when addText is empty, so
				// "Done" with no extra text is shown as "Done " with a trailing space.
				result = MessageBox.Show(msg + " " + addText, caption, buttons, icon, defaultButton, options);

			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Error showing message");
			}

			return result;
		}

		#endregion Mediary methods to VB app

	}

}
