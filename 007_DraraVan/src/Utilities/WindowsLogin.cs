using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace DraraVan.Utilities
{
	/// <summary>
	/// The credentials dialog for a server or proxy: user name, password, domain and whether to
	/// save them. Saved credentials live in the system credential store (CRED), which only
	/// Windows has; elsewhere nothing is read from or saved to a store.
	/// </summary>
	public class WindowsLogin
	{
		private readonly Uri mUri;

		public string Name { get; set; }
		public string Password { get; set; }
		public string Domain { get; set; }
		public string Caption { get; set; }
		/// <summary>
		/// When set, GetCredentials shows the dialog if nothing is stored.
		/// </summary>
		public bool AlwaysDisplay { get; set; }
		public bool SaveChecked { get; set; }

		public bool CanSaveCredentialsToSystem
		{
			get { return Environment.OSVersion.Platform == PlatformID.Win32NT; }
		}

		private string target
		{
			get { return mUri.Host; }
		}

		public WindowsLogin(Uri uri)
		{
			mUri = uri;
			Name = "";
			Password = "";
			Domain = "";
			Caption = "Log in to " + uri.Host;
		}

		/// <summary>
		/// DialogResult.None when stored credentials were found, without a dialog; otherwise the
		/// dialog's result when AlwaysDisplay is set, else Cancel.
		/// </summary>
		public DialogResult GetCredentials()
		{
			if (readCredentialsFromSystem())
				return DialogResult.None;

			return AlwaysDisplay ? Show() : DialogResult.Cancel;
		}

		private bool readCredentialsFromSystem()
		{
			if (!CanSaveCredentialsToSystem)
				return false;

			IntPtr credentialPtr;
			if (!CRED.CredRead(target, CRED.CRED_TYPE.CRED_TYPE_GENERIC, 0, out credentialPtr))
				return false;

			var nc = (CRED.NativeCredential)Marshal.PtrToStructure(credentialPtr, typeof(CRED.NativeCredential));
			string user = CRED.ResolveCredentialUserName(nc) ?? "";
			Password = CRED.ResolveCredentialsPassword(nc);
			CRED.Release(credentialPtr, nc);

			int i = user.IndexOf('\\');
			Domain = i == -1 ? "" : user.Substring(0, i);
			Name = user.Substring(i + 1);
			return true;
		}

		/// <summary>
		/// Writes the credentials to the system store when save is true; when false they are
		/// written only for this session.
		/// </summary>
		public bool SaveCredentialsToSystem(bool save)
		{
			if (!CanSaveCredentialsToSystem)
				return false;

			string user = Domain.Length > 0 ? Domain + "\\" + Name : Name;
			var blob = Encoding.Unicode.GetBytes(Password);
			var cred = new CRED.Credential();
			cred.type = (uint)CRED.CRED_TYPE.CRED_TYPE_GENERIC;
			cred.targetName = target;
			cred.userName = user;
			cred.credentialBlobSize = (uint)blob.Length;
			cred.credentialBlob = Marshal.StringToCoTaskMemUni(Password);
			cred.persist = (uint)(save ? CRED.CRED_PERSIST.CRED_PERSIST_LOCAL_MACHINE : CRED.CRED_PERSIST.CRED_PERSIST_SESSION);
			try
			{
				return CRED.CredWrite(cred, 0);
			}
			finally
			{
				Marshal.FreeCoTaskMem(cred.credentialBlob);
			}
		}

		/// <summary>
		/// Shows the dialog, filled with the current values; on OK the entered values are kept.
		/// </summary>
		public DialogResult Show()
		{
			using (var form = new Form())
			{
				form.Text = Caption;
				form.Name = "WindowsLogin";
				form.FormBorderStyle = FormBorderStyle.FixedDialog;
				form.StartPosition = FormStartPosition.CenterScreen;
				form.MinimizeBox = false;
				form.MaximizeBox = false;
				form.ClientSize = new Size(320, 170);

				var server = new Label { Text = mUri.ToString(), Location = new Point(10, 10), Size = new Size(300, 18) };
				var name = addField(form, "User name:", Name, 35, false);
				var password = addField(form, "Password:", Password, 65, true);
				var domain = addField(form, "Domain:", Domain, 95, false);
				var save = new CheckBox { Text = "Remember my password", Checked = SaveChecked, Location = new Point(90, 120), Size = new Size(220, 20), Name = "save" };
				var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(150, 142), Name = "ok" };
				var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(235, 142), Name = "cancel" };
				form.Controls.AddRange(new Control[] { server, save, ok, cancel });
				form.AcceptButton = ok;
				form.CancelButton = cancel;

				DialogResult result = form.ShowDialog();
				if (result == DialogResult.OK)
				{
					Name = name.Text;
					Password = password.Text;
					Domain = domain.Text;
					SaveChecked = save.Checked;
				}
				return result;
			}
		}

		private static TextBox addField(Form form, string label, string text, int top, bool isPassword)
		{
			form.Controls.Add(new Label { Text = label, Location = new Point(10, top + 3), Size = new Size(80, 18) });
			var box = new TextBox { Text = text, Location = new Point(90, top), Size = new Size(220, 20), UseSystemPasswordChar = isPassword, Name = label.TrimEnd(':').Replace(" ", "") };
			form.Controls.Add(box);
			return box;
		}
	}
}
