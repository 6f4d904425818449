/*
 * Holds one site connection: its display name, a URL that always ends in "/", a random GUID key,
 * and the times of its connection attempts. Authenticate hands the site to an SPSiteSynchronizer
 * and subscribes to its ExecutionFinished event. When that event arrives,
 * _siteSync_AuthenticationFinished records the outcome, can rename the connection, disposes the
 * synchronizer and calls fireAuthenticationFinished. That method runs FillResources before raising
 * AuthenticationFinished. When authenticated, FillResources asks the site for its members, and
 * _spSite_GetMembersFinished brings the custom resource list registered under the lowercased URL
 * into line with the members that have an email address, then raises GetMembersFinished.
 */
using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using System.Windows.Forms;
using DraraVan.Connectors;
using DraraVan.Utilities;
using TelmeTro.Commands;

namespace TelmeTro.SiteConnections
{
	[Serializable()]
	public class SPSiteConnection
	{
		#region Class Data

		private string _displayName="";
		private string _siteURL="";
		/// <summary>
		/// GUID string from createConnectionKey; the manager control uses it as each list row's key
		/// and Tag.
		/// </summary>
		private string _key="";
		/// <summary>
		/// LastConnectionAttempt and LastSuccessfulConnection get the same instant on success,
		/// which WasLastConnectionSuccessful relies on.
		/// </summary>
		private DateTime _lastSuccessfulConnection;
		private DateTime _lastConnectionAttempt;
		private DateTime _lastAuthenticatedOn;
		private bool _isAuthenticating = false;
		private bool _isAuthenticated = false;
		private SPUtils.SPloginType _loginType;
		private string _connectionErrorDetails = "";
		/// <summary>
		/// Set from the assignName argument of each Authenticate call and read when that
		/// authentication finishes.
		/// </summary>
		private bool _updateNameOnAuthentication = false;
		private CommandErrors _authenticationErrors;
		private SPSiteSynchronizer _siteSync;
		/// <summary>
		/// Kept only while an authentication is pending, so the finish handler can compute a unique
		/// name; it is cleared in that handler's finally block.
		/// </summary>
		private SPSiteConnections _authenticationSiteConnections;
		private bool _updateNameOnNextConnection = false;


		#region Authentication

		/// <summary>
		/// Created once in each constructor, so the same delegate instance is attached to every
		/// synchronizer.
		/// </summary>
		private ExecutionFinishedEventHandler _siteSync_AuthenticationFinishedHandler;

		public event AuthenticationFinishedEventHandler AuthenticationFinished;
		public delegate void AuthenticationFinishedEventHandler(Object Sender);

		#endregion

		#region GetMembers

		private BaseConnector.DraraVanSharePointCallback _spSite_GetMembersFinishedHandler;

		public event GetMembersFinishedEventHandler GetMembersFinished;
		public delegate void GetMembersFinishedEventHandler(Object Sender);

		#endregion

		#endregion Class Data

		#region SPSiteConnection Constructors
		public SPSiteConnection() 
		{
			// The parameterless constructor leaves the name and URL empty; only the key and
			// handlers are set.
			_key = createConnectionKey();

			_siteSync_AuthenticationFinishedHandler = new ExecutionFinishedEventHandler(_siteSync_AuthenticationFinished);
			_spSite_GetMembersFinishedHandler = new BaseConnector.DraraVanSharePointCallback(_spSite_GetMembersFinished);
		}

		public SPSiteConnection(Site aSite) {
			_displayName = aSite.DisplayName;
			_siteURL = SPUtils.GetSiteUriString(aSite);
			if (!_siteURL.EndsWith("/"))
				_siteURL += "/";
			_key = createConnectionKey();

			_siteSync_AuthenticationFinishedHandler = new ExecutionFinishedEventHandler(_siteSync_AuthenticationFinished);
			_spSite_GetMembersFinishedHandler = new BaseConnector.DraraVanSharePointCallback(_spSite_GetMembersFinished);
		}
		public SPSiteConnection(String displayName, String siteURL) {
			_displayName = displayName;
			// This constructor lowercases the URL, while the Site constructor and the SiteUrl
			// setter keep its case.
			_siteURL = siteURL.ToLowerInvariant();
			if (!_siteURL.EndsWith("/"))
				_siteURL += "/";
			_key = createConnectionKey();

			_siteSync_AuthenticationFinishedHandler = new ExecutionFinishedEventHandler(_siteSync_AuthenticationFinished);
			_spSite_GetMembersFinishedHandler = new BaseConnector.DraraVanSharePointCallback(_spSite_GetMembersFinished);
		}
		#endregion SPSiteConnection Constructors

		/// <summary>
		/// Resets both connection dates to the Utils null date and clears the error text; name,
		/// URL, key and login type stay.
		/// </summary>
		private void initialize()
		{
			Utils.SetDateToNull(ref _lastSuccessfulConnection);
			Utils.SetDateToNull(ref _lastConnectionAttempt);
			_connectionErrorDetails = "";
		}


		#region Accessible Properties

		public String Key
		{
			get { return _key; }
			set { _key = value; }
		}

		public String DisplayName
		{
			get { return _displayName; }
			set { _displayName = value; }
		}

		public String SiteUrl
		{
			get { return _siteURL; }
			set
			{
				_siteURL = value;
				if (!_siteURL.EndsWith("/"))
					_siteURL += "/";
			}
		}

		public DateTime LastSuccessfulConnection
		{
			get { return _lastSuccessfulConnection; }
			set { _lastSuccessfulConnection = value; }
		}

		public DateTime LastConnectionAttempt
		{
			get { return _lastConnectionAttempt; }
			set { _lastConnectionAttempt = value; }
		}

		/// <summary>
		/// True only when both dates hold the same value, e.g. after a success both equal the same
		/// now; after a later failure only the attempt time moves.
		/// </summary>
		public bool WasLastConnectionSuccessful
		{
			get { return (_lastConnectionAttempt == _lastSuccessfulConnection); }
		}

		public bool UpdateNameOnNextConnection
		{
			get { return _updateNameOnNextConnection; }
			set { _updateNameOnNextConnection = value; }
		}

		public String ConnectionErrorDetails
		{
			get { return _connectionErrorDetails; }
			set { _connectionErrorDetails = value; }
		}

		public SPUtils.SPloginType LoginType
		{
			get { return _loginType; }
			set { _loginType = value; }
		}

		public bool IsAuthenticating
		{
			get { return _isAuthenticating; }
		}

		public bool IsAuthenticated
		{
			get { return _isAuthenticated; }
		}

		public DateTime LastAuthenticatedOn
		{
			get { return _lastAuthenticatedOn; }
		}

		/// <summary>
		/// Returns false at once if an authentication is pending. Returns true once the
		/// synchronizer has started, and the real outcome arrives through AuthenticationFinished.
		/// On an exception it shows the error, clears the pending flag and disposes the
		/// synchronizer.
		/// </summary>
		public System.Boolean Authenticate(SPSiteConnections siteConnections, System.Boolean assignName)
		{
			if (_isAuthenticating)
				return false;

			try
			{
				_isAuthenticating = true;
				_authenticationSiteConnections = siteConnections;
				_authenticationErrors = new CommandErrors();
				_updateNameOnAuthentication = assignName;

				Site aSite;
				aSite = SPUtils.GetGALVOMEXSite(TelmeTro.ErrorsAndReporting.GALVOMEXLogReporter.SubReporter, this._siteURL);
				_siteSync = new SPSiteSynchronizer();
				_siteSync.Errors = _authenticationErrors;
				_siteSync.Site = aSite;
				_siteSync.GetSiteChildren = false;
				// Attached before Execute so that the finish notification reaches this object.
				_siteSync.ExecutionFinished += this._siteSync_AuthenticationFinishedHandler;
				if (!_siteSync.Execute())
					return false;
				return true;
			}
			catch (System.Exception ex)
			{
				UIMessaging.ShowEx(ex, Res.ErrMsg_AuthenticatingSite);
				_isAuthenticating = false;
				if (_siteSync != null)
					_siteSync.Dispose();
				_updateNameOnAuthentication = false;
				return false;
			}
		}

		#endregion Accessible Properties

		/// <summary>
		/// Compares DisplayName and SiteUrl with exact string equality; Key is ignored, so two
		/// connections with different keys can be equal.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj is SPSiteConnection) {
				SPSiteConnection aSC = obj as SPSiteConnection;
				if (aSC.DisplayName != _displayName)
					return false;
				if (aSC.SiteUrl != _siteURL)
					return false;
				return true;
			}
			return false;
		}

		public override string ToString()
		{
			return _displayName;
		}

		public String GetStatusDisplay(Boolean includePrefix)
		{
			String display = "";

			// A null last-success date means the connection has never been authenticated.
			if (Utils.IsDateNull(this.LastSuccessfulConnection)) {
				display = Res.ConnectionStatus_NotAuthenticated;
			}
			else {
				if (includePrefix)
					display = Res.Wiz_SelectMultipleSites_SCLastConnectionHeader + ": ";
				// Yields, with the prefix, the header text, ": ", then the short date and short
				// time joined by a space.
				display += this.LastSuccessfulConnection.ToShortDateString() + @" " + this.LastSuccessfulConnection.ToShortTimeString();
			}
			return display;
		}


		public void ClearUserData()
		{
			initialize();
		}

		private String createConnectionKey()
		{
			return System.Guid.NewGuid().ToString();
		}


		#region Authentication Delegates
		/// <summary>
		/// Clears the pending flag first, then stamps the attempt time. A failure shows the summary
		/// of the first collected error, and a success stamps both success times and can assign a
		/// unique name. The finally block disposes the synchronizer even if recording throws, but
		/// the event at the end is raised only when no exception escapes.
		/// </summary>
		private void _siteSync_AuthenticationFinished(object sender)
		{
			_isAuthenticating = false;
			SPSiteSynchronizer aCmd = sender as SPSiteSynchronizer;
			try
			{
				DateTime now = System.DateTime.Now;
				this.LastConnectionAttempt = now;
				if (!aCmd.Success)
				{
					_lastAuthenticatedOn = DateTime.MinValue;
					_isAuthenticated = false;
					if(_authenticationErrors != null && _authenticationErrors.Items.Count > 0)
						UIMessaging.ShowErrorMsg(ErrorHandling.GetErrorSummary(_authenticationErrors.Items[0]));
				} else {
					this.LastSuccessfulConnection = now;
					_lastAuthenticatedOn = now;
					_isAuthenticated = true;
					if (_updateNameOnAuthentication)
						_displayName = SPSiteConnections.GetUniqueSiteName(_authenticationSiteConnections, aCmd.Site.DisplayName);
				}
			}
			finally {
				aCmd.Dispose();
				aCmd = null;
				_authenticationSiteConnections = null;
			}
			this.fireAuthenticationFinished();
		}

		#endregion

		/// <summary>
		/// The resource list name is the lowercased URL, so the lookup does not depend on the URL's
		/// case. If no list is registered, the status update is skipped, but when authenticated the
		/// members are still requested.
		/// </summary>
		public void FillResources()
		{
			CustomResourcesManager aCustResMgr = MMAppContext.Instance.MMApp.CustomResourcesManager;
			CustomResources aResList = null;
			String resListName = this._siteURL.ToLowerInvariant();
			if (aCustResMgr.IsResourceListRegistered(resListName))
			{
				aResList = aCustResMgr.GetResourceList(resListName);
			}

			if (IsAuthenticated)
			{
				if (aResList != null)
					aResList.LoadStatus = Res.Resources_LoadingFromSharePoint;

				Site aSite = SPUtils.GetGALVOMEXSite(TelmeTro.ErrorsAndReporting.GALVOMEXLogReporter.SubReporter, this._siteURL);
				// Each call makes a new Site object and attaches the handler to it; the result
				// comes back in _spSite_GetMembersFinished.
				aSite.GetMembersCompleted += _spSite_GetMembersFinishedHandler;
				aSite.GetMembers();
			}
			else
			{
				if (aResList != null)
					aResList.LoadStatus = Res.Resources_LoadingFromSharePointDueToAuthentication;
			}
			aResList = null;
			aCustResMgr = null;
		}

		#region Authentication Methods

		/// <summary>
		/// FillResources also runs after a failed authentication, where it only sets the list's
		/// status.
		/// </summary>
		private void fireAuthenticationFinished()
		{
			this.FillResources();
			if (this.AuthenticationFinished != null)
				this.AuthenticationFinished(this);
		}

		#endregion

		#region GetMembers Async Methods

		/// <summary>
		/// If no list is registered under the URL, nothing changes, but GetMembersFinished is still
		/// raised.
		/// </summary>
		private void _spSite_GetMembersFinished(object sender)
		{
			Site aSite = sender as Site;
			CustomResourcesManager aCustResMgr = MMAppContext.Instance.MMApp.CustomResourcesManager;
			CustomResources aResList = null;
			String resListName = this._siteURL.ToLowerInvariant();
			if (aCustResMgr.IsResourceListRegistered(resListName))
			{
				aResList = aCustResMgr.GetResourceList(resListName);
				aResList.LoadStatus = Res.Resources_LoadedFromSharePoint;

				#region Add resources that are in the response
				//Fill a set to keep track of existing entries
				System.Collections.Generic.HashSet<string> entries = new HashSet<string>();
				foreach (CustomResource resEntry in aResList)
				{
					entries.Add(resEntry.ResourceId);
				}

				foreach (Member mbr in aSite.Members)
				{
					// Members without an email address are skipped, so any existing resource for
					// them is removed below.
					if ((mbr.Email == null) || mbr.Email.Length == 0)
						continue;
					CustomResource res = null;
					string name = mbr.DisplayName;
					// Example: "Doe, Jane" is stored as "Doe, Jane;".
					if (name.IndexOf(',') >= 0)
						name = name + ";";
					// Resources are keyed by member ID; an existing entry keeps its identity and
					// only gets its name and email refreshed.
					if (aResList.HasResource(mbr.ID)) {
						res = aResList.GetResource(mbr.ID);
						entries.Remove(mbr.ID);
					}
					else {
						res = aResList.AddResource(mbr.ID, name);
					}
					res.DisplayName = name;
					res.Email = mbr.Email;
				}
				#endregion

				#region Remove resources that are no longer in the response
				// Removal waits until the list has been fully enumerated, so the list is not
				// modified while it is walked.
				foreach (String key in entries)
				{
					aResList.RemoveResource(key);
				}
				#endregion

				aResList.LoadStatus = Res.Resources_Ready;
				aResList = null;
			}
			aCustResMgr = null;
			fireGetMembersFinished();
		}

		private void fireGetMembersFinished()
		{
			if (this.GetMembersFinished != null)
				this.GetMembersFinished(this);
		}

		#endregion

	}
}
