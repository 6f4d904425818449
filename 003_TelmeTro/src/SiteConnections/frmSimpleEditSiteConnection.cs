using System;
using System.Windows.Forms;

namespace TelmeTro.SiteConnections
{
	/// <summary>
	/// Dialog for the name and address of a site connection. A connection that is set is edited
	/// in place; otherwise OK makes a new one, which the caller adds to its collection.
	/// </summary>
	public partial class frmSimpleEditSiteConnection : Form
	{
		private SPSiteConnection _siteConnection;
		private SPSiteConnections _siteConnections;

		public frmSimpleEditSiteConnection()
			: this("", "")
		{
		}

		public frmSimpleEditSiteConnection(string defaultName, string defaultURL)
		{
			InitializeComponent();
			lblName.Text = Res.SiteConnections_HeaderName;
			lblUrl.Text = Res.SiteConnections_HeaderUrl;
			this.Text = Utils.GetAppName();
			txtName.Text = defaultName;
			txtUrl.Text = defaultURL;
		}

		public SPSiteConnection SiteConnection
		{
			get { return _siteConnection; }
			set
			{
				_siteConnection = value;
				if (value != null)
				{
					txtName.Text = value.DisplayName;
					txtUrl.Text = value.SiteUrl;
				}
			}
		}

		/// <summary>
		/// The collection the name must be unique in.
		/// </summary>
		public SPSiteConnections SiteConnections
		{
			get { return _siteConnections; }
			set { _siteConnections = value; }
		}

		/// <summary>
		/// The address must be an absolute http or https address; a blank name takes the address.
		/// The name is made unique among the other connections.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			Uri uri;
			string url = txtUrl.Text.Trim();
			if (!Uri.TryCreate(url, UriKind.Absolute, out uri) || (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps))
			{
				UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_CreatingSC, url));
				txtUrl.Focus();
				return;
			}
			string name = txtName.Text.Trim();
			if (Utils.IsBlank(name))
				name = url;
			SPSiteConnection sameName = _siteConnections == null ? null : _siteConnections.GetSiteConnectionByName(name);
			if (sameName != null && sameName != _siteConnection)
				name = SPSiteConnections.GetUniqueSiteName(_siteConnections, name);

			if (_siteConnection == null)
				_siteConnection = new SPSiteConnection(name, url);
			else
			{
				_siteConnection.DisplayName = name;
				_siteConnection.SiteUrl = url;
			}
			DialogResult = DialogResult.OK;
			Close();
		}
	}
}
