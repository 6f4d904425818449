/*
 * Holds the shared base state and helpers for objects that talk to a remote site's web services.
 * Each instance carries a target Uri, an id, audit fields, a parent container and status flags.
 * Process-wide static tables record credentials, active tests, forms-login cookie containers and
 * pending async operations, and each table is locked on itself. Instances are built either from a
 * parent container, taking its Uri and login type, or from an explicit Uri. build fills fields
 * from XML attributes and toXml writes the same names back. Before a service call,
 * setAuthentication attaches the user agent plus either a cookie container or credentials, and
 * generateProxy resolves the system proxy and may prompt once for proxy credentials.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;
using System.Web;
using System.Collections;
using System.Net;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Collections.Generic;

using DraraVan.Utilities;
using DraraVan.Connectors.UserStates;

namespace DraraVan.Connectors
{
	public class BaseConnector
	{
#region Constants

		/// <summary>
		/// Joins the parts of the ids built by the get...AsyncID methods, giving strings such as
		/// Uri, separator, list id, separator, new GUID.
		/// </summary>
		public const string cAsyncIDSeparator = ":";
		public const string cProxyTest = "http://www.proxytest.example/";


#region Attribute Names - used for document serialization

		/// <summary>
		/// XML attribute names; cID through cContainerDisplayName are the ones build reads and
		/// toXml writes, so renaming one changes the serialized format in both directions.
		/// </summary>
		public const string cDone = "Done";
		public const string cID = "ID"; // for items and lists
		public const string cCreatedOn = "Created";
		public const string cCreatedBy = "Author";
		public const string cModifiedOn = "Modified";
		public const string cModifiedBy = "Editor";
		public const string cTitle = "Title";
		public const string cDescription = "Description";
		public const string cContainerID = "ContainerID";
		public const string cContainerDisplayName = "ContainerDisplayName";
		public const string cFieldRef = "FieldRef";
		public const string cType = "Type";
		public const string cValue = "Value";
		public const string cName = "Name";
		public const string cUrl = "Url"; // this is like the p key of an object or location of a SharePoint item
		public const string cFSObjType = "FSObjType"; // determines if an item in a list is a list or not

#endregion // Attribute Names - used for document serialization



#region Server Access Point Suffixes

		// below are the suffixes used to access services within SharePoint.
		// most are using web services, but sometimes the UI is used rather than a web service.
		protected const string cWSSUserGroupASMX = "_vti_bin/UserGroup.asmx";	// Need this to group lookup accounts/users/roles.
		/// <summary>
		/// generateURL appends these suffixes directly to AbsoluteUri, and they have no leading
		/// slash, so the base Uri must end with a slash to give a valid service path.
		/// </summary>
		protected const string cWSSListsASMX = "_vti_bin/lists.asmx";
		protected const string cWSSViewsASMX = "_vti_bin/views.asmx";			// Need this for ListViewCollection
		protected const string cWSSSearchASMX = "_vti_bin/search.asmx";			// Need this for full text searches
		protected const string cWSSSPSearchASMX = "_vti_bin/spsearch.asmx";		// Need this for full text searches
		protected const string cWSSImagingASMX = "_vti_bin/imaging.asmx";		// Need this for image libraries
		
		protected const string cLayouts = "_layouts";

#endregion // Server Access Point Suffixes

		protected const int MAXITEMCHUNK = 100;
#endregion // Constants

		/// <summary>
		/// Static, so one value is shared by every connector; setAuthentication copies it onto each
		/// SOAP proxy.
		/// </summary>
		public static string UserAgent
		{
			get { return _sUserAgent; }
			set { _sUserAgent = value; }
		}

#region Private Static Class Members

		public static string _sUserAgent = "DraraVan/1.0";
		/// <summary>
		/// Keyed by host, with the full Uri text as the value, so at most one test per host is
		/// recorded at a time.
		/// </summary>
		protected static Dictionary<string, string> sActiveTests = new Dictionary<string, string>();
		/// <summary>
		/// Keyed by host only, so every Uri on the same host shares one credential entry.
		/// </summary>
		protected static Dictionary<string, ICredentials> sCredentials = new Dictionary<string, ICredentials>();
		/// <summary>
		/// Keyed by the full Uri object, not the host, so a cookie container stored for one site
		/// Uri is not found when looking up a different Uri on the same host.
		/// </summary>
		protected static Hashtable sAuthenticationCookieContainers = new Hashtable();
		protected static bool HasActiveTest(Uri uri)
		{
			lock (sActiveTests) return sActiveTests.ContainsKey(uri.Host);
		}

		/// <summary>
		/// Returns false and leaves the first entry in place when a test for the same host is
		/// already recorded, which lets callers skip starting a second concurrent test for that
		/// host.
		/// </summary>
		protected static bool AddActiveTest(Uri uri)
		{
			lock (sActiveTests)
			{
				if (sActiveTests.ContainsKey(uri.Host))
					return false;
				sActiveTests[uri.Host] = uri.ToString();
				return true;
			}
		}

		protected static void RemoveActiveTest(Uri uri)
		{
			lock (sActiveTests)
			{
				if (sActiveTests.ContainsKey(uri.Host))
					sActiveTests.Remove(uri.Host);
			}
		}

		protected static bool HasCredentials(Uri uri)
		{
			lock (sCredentials) return sCredentials.ContainsKey(uri.Host);
		}

		protected static void AddCredentials(Uri uri, ICredentials credentials)
		{
			// Overwrites any earlier credentials for the host.
			lock (sCredentials) sCredentials[uri.Host] = credentials;
		}

		protected static void RemoveCredentials(Uri uri)
		{
			lock (sCredentials)
				if (sCredentials.ContainsKey(uri.Host))
					sCredentials.Remove(uri.Host);
		}

		/// <summary>
		/// Falls back to the process default credentials when nothing is registered for the host,
		/// so the result is never taken from an empty table.
		/// </summary>
		protected static ICredentials GetCredentials(Uri uri)
		{
			ICredentials c = CredentialCache.DefaultCredentials;
			lock (sCredentials)
				if (sCredentials.ContainsKey(uri.Host))
					c = sCredentials[uri.Host];
			return c;
		}

		/// <summary>
		/// Returns false without replacing an existing container for the same Uri.
		/// </summary>
		protected static bool AddCookieContainer(Uri uri, CookieContainer cc)
		{
			lock (sAuthenticationCookieContainers)
			{
				if (sAuthenticationCookieContainers.ContainsKey(uri))
					return false;
				sAuthenticationCookieContainers[uri] = cc;
				return true;
			}
		}

		protected static void RemoveCookieContainer(Uri uri)
		{
			lock (sAuthenticationCookieContainers)
				if (sAuthenticationCookieContainers.ContainsKey(uri))
					sAuthenticationCookieContainers.Remove(uri);
		}

		/// <summary>
		/// Keyed by each operation's UserSuppliedState, so two operations whose states are equal
		/// cannot both be registered; the second AddAsyncOperation returns false.
		/// </summary>
		private static Hashtable sAsyncOperations = new Hashtable();
		protected static bool AddAsyncOperation(AsyncOperation op)
		{
			lock (sAsyncOperations)
			{
				if (sAsyncOperations.ContainsKey(op.UserSuppliedState))
					return false;
				sAsyncOperations[op.UserSuppliedState] = op;
				return true;
			}
		}

		protected static void RemoveAsyncOperation(AsyncOperation op)
		{
			lock (sAsyncOperations)
				if (sAsyncOperations.ContainsKey(op.UserSuppliedState))
					sAsyncOperations.Remove(op.UserSuppliedState);
		}

		/// <summary>
		/// Returns null when the key is not registered or its value is not an AsyncOperation.
		/// </summary>
		protected static AsyncOperation ResolveUserState(object key)
		{
			lock (sAsyncOperations)
				if (sAsyncOperations.Contains(key))
					return sAsyncOperations[key] as AsyncOperation;
			return null;
		}

		/// <summary>
		/// Returns the operation's user state only when it is an Authorization; a null operation or
		/// any other state type gives null.
		/// </summary>
		protected static Connectors.UserStates.Authorization getAuthorization(AsyncOperation op)
		{
			if (op == null)
				return null;

			lock (sAsyncOperations)
				if (op.UserSuppliedState is Connectors.UserStates.Authorization)
					return op.UserSuppliedState as Connectors.UserStates.Authorization;
			return null;
		}

		/// <summary>
		/// Starts true and is only changed through the IsProxyAuthorized setter.
		/// </summary>
		static protected bool sIsProxyAuthorized = true;
		public static bool IsProxyAuthorized
		{
			get { return sIsProxyAuthorized; }
			set { sIsProxyAuthorized = value; }
		}

		/// <summary>
		/// Null until generateProxy obtains proxy credentials; once set it is reused for every
		/// connector and no further prompt is shown.
		/// </summary>
		static protected NetworkCredential sProxyCredentials = null;

#endregion // Private Static Class Members


#region Private Static Methods

		/// <summary>
		/// Given a web exception check to see if the status code was a 407, or proxy not authorized.
		/// </summary>
		/// <param name="webex"></param>
		/// <returns></returns>
		protected static bool IsProxyNotAuthorizedException(WebException webex)
		{
			// Only protocol errors carry an HTTP response, so timeouts, connection failures and
			// similar statuses return false.
			if (webex.Status == WebExceptionStatus.ProtocolError)
				if (webex.Response is HttpWebResponse)
				{
					HttpWebResponse hwrsp = webex.Response as HttpWebResponse;
					return hwrsp.StatusCode == HttpStatusCode.ProxyAuthenticationRequired;
				}
				else
					return false;
			return false;
		}
		/// <summary>
		/// True only for a protocol error whose HTTP response status is 404.
		/// </summary>
		protected static bool IsNotFoundException(WebException webex)
		{
			if (webex.Status == WebExceptionStatus.ProtocolError)
				if (webex.Response is HttpWebResponse)
				{
					HttpWebResponse hwrsp = webex.Response as HttpWebResponse;
					return hwrsp.StatusCode == HttpStatusCode.NotFound;
				}
				else
					return false;
			return false;
		}

		/// <summary>
		/// Returns HttpStatusCode.Unused as a marker when the exception has no HTTP response to
		/// read a status from.
		/// </summary>
		protected static HttpStatusCode GetHttpStatusCode(WebException webex)
		{
			if (webex.Status == WebExceptionStatus.ProtocolError)
				if (webex.Response is HttpWebResponse)
				{
					HttpWebResponse hwrsp = webex.Response as HttpWebResponse;
					return hwrsp.StatusCode;
				}
				else
					return HttpStatusCode.Unused;
			return HttpStatusCode.Unused;
		}

#endregion // Private Static Methods


#region Private Non Static Methods

		
		/// <summary>
		/// The Message setter forwards each new message to this reporter when it is not null.
		/// </summary>
		public IActivityReporter ActivityReporter
		{
			get { return mActivityReporter; }
			set { mActivityReporter = value; }
		}
		protected IActivityReporter mActivityReporter = new ActivityReporter();

		private ICredentials mCredentials = CredentialCache.DefaultCredentials;
		/// <summary>
		/// Resolves per call: credentials registered for mUri's host if any, otherwise the process
		/// default credentials; with no Uri the default is returned.
		/// </summary>
		public ICredentials Credentials
		{
			get 
			{
				ICredentials c = CredentialCache.DefaultCredentials;
				if (mUri != null)
				{
					ICredentials sc = GetCredentials(mUri);
					if (sc != null)
						c = sc;
				}
				return c;
			}
		} 
		
#endregion // Private Non Static Methods


#region Protected Members

		/// <summary>
		/// Controls whether or not a messagebox is displayed on error
		/// </summary>
		protected bool mSilentFail = false;
		public bool SilentFail
		{
			get { return mSilentFail; }
			set { mSilentFail = value; }
		}
		
		/// <summary>
		/// Did the authorization process complete
		/// </summary>
		protected bool mIsAuthorized = false;
		public bool IsAuthorized
		{
			get { return mIsAuthorized; }
		}
		protected DateTime mCreatedOn = DateTime.MinValue;
		protected string mCreatedBy = "";
		protected DateTime mModifiedOn = DateTime.MinValue;
		protected string mModifiedBy = "";

		protected bool mIsLoggedIn = false;
		/// <summary>
		/// The Uri points at the Server, Site/Web, or List.  The Authorization object uses discovery to
		/// find the access points for lists and views
		/// </summary>
		protected Uri mUri = null;
		/// <summary>
		/// The setter rejects null and resets login, authorization, display name, description,
		/// Exists and Success, so state from the previous target is not carried over; overrides
		/// should keep this reset.
		/// </summary>
		public virtual Uri Uri
		{
			get { return mUri; }
			set 
			{
				if (value == null)
					throw new Exception("Cannot set Uri to null value");

				mUri = value; 
				mIsLoggedIn = false;
				mIsAuthorized = false;
				mDisplayName = "";
				mDescription = "";
				mExists = false;
				mSuccess = true;
			}
		}
		public bool HasUri
		{
			get { return mUri != null; }  
		}
		public DateTime CreatedOn
		{
			get { return mCreatedOn; }
		}
		public string CreatedBy
		{
			get { return mCreatedBy; }
		}

		public DateTime ModifiedOn
		{
			get { return mModifiedOn; }
		}

		public string ModifiedBy
		{
			get { return mModifiedBy; }
		}
		
		/// <summary>
		/// Display Uri for this item, providing it has one.
		/// </summary>
		public virtual Uri DisplayUri
		{
			get { return null; }
		}

		/// <summary>
		/// Edit Uri for this item, providing it has one.
		/// </summary>
		public virtual Uri EditUri
		{
			get { return null; }
		}

		/// <summary>
		/// Create Uri for this item, providing it has one.
		/// </summary>
		public virtual Uri CreateUri
		{
			get { return null; }
		}

		public enum LoginTypes
		{
			Unknown,
			WindowsAuthentication,
			SharePointForms
		}
		protected LoginTypes mLoginType = LoginTypes.WindowsAuthentication;
		public LoginTypes LoginType
		{
			get { return mLoginType; }
			set { mLoginType = value; }
		}
		public bool IsLoggedIn
		{
			get { return mIsLoggedIn; }
		}
		protected string mID = "";
		public string ID
		{
			get { return mID; }
		}

		protected string mDisplayName = "";
		/// <summary>
		/// get's the displayname of the object, currentuser.displayname
		/// </summary>
		public string DisplayName
		{
			get { return mDisplayName; }
		}

		/// <summary>
		/// Each BaseConnector must have a container.  For the administration site this would be the 
		/// administration site and it would be initialized with null.  To get the containing list of a list item, the list
		/// would be the container for the item.
		/// </summary>
		protected BaseConnector mContainer = null;
		public BaseConnector Container
		{
			get { return mContainer; }
			set { mContainer = value; }
		}

		protected string mPersistentContainerID = "";
		public string PersistentContainerID
		{
			get { return mPersistentContainerID; }
		} // for roles, this would be the siteid, for users, null
		/// <summary>
		/// Prefers the live container's ID and falls back to the value read by build, so a detached
		/// object still reports where it came from.
		/// </summary>
		public string DynamicContainerID
		{
			get
			{
				if (mContainer != null)
					return mContainer.ID;
				else
					return mPersistentContainerID;
			}
		}

		/// <summary>
		/// False whenever there is no container, even if the persisted ID is empty.
		/// </summary>
		public bool DynamicContainerIDMatchesPersistentContainerID
		{
			get
			{
				if (mContainer == null)
					return false;
				return mContainer.ID == mPersistentContainerID;
			}
		}

		protected string mPersistentContainerDisplayName = "";
		public string PersistentContainerDisplayName { get { return mPersistentContainerDisplayName; } }
		
		/// <summary>
		/// Same choice as DynamicContainerID: the live container's display name first, else the
		/// persisted one.
		/// </summary>
		public string DynamicContainerDisplayName
		{
			get
			{
				if (mContainer != null)
					return mContainer.DisplayName;
				else
					return mPersistentContainerDisplayName;
			}
		}

		protected string mDescription = "";
		public string Description
		{
			get { return mDescription; }
		}

		/// <summary>
		/// If True, then indicates that the site exists for this member.
		/// </summary>
		protected bool mExists = false;
		public bool Exists
		{
			get { return mExists; }
		}

		protected bool mSuccess = true;
		public bool Success
		{
			get { return mSuccess; }
		}

		protected bool mCancelled = false;
		public bool Cancelled
		{
			get { return mCancelled; }
		}

		protected HttpStatusCode mHttpStatusCode = HttpStatusCode.OK;
		public HttpStatusCode HttpStatusCode
		{
			get { return mHttpStatusCode; }
		}

		public enum ErrorCodes
		{
			Unknown,
			MaximumLoginAttempts
		}
		protected ErrorCodes mErrorCode = ErrorCodes.Unknown;
		public ErrorCodes ErrorCode
		{
			get { return mErrorCode; }
			set { mErrorCode = value; }
		}

		protected string mMessage = "";
		public string Message
		{
			get { return mMessage; }
			// Also pushes the text to the activity reporter so progress shown to the user stays in
			// step with this field.
			set
			{
				mMessage = value;
				if (mActivityReporter != null)
					mActivityReporter.Message = mMessage;
			}
		}
		public DateTime LastGetDateTime
		{
			get { return _lastGetDateTime; }
		}
		protected DateTime _lastGetDateTime = DateTime.MinValue;

		public DateTime LastReadDateTime
		{
			get { return _lastReadDateTime; }
		}
		protected DateTime _lastReadDateTime = DateTime.MinValue;

		public object UserData { get; set; }

		public object DataContext { get; set; }
		public object ViewContext { get; set; }

#endregion // Protected Members


#region Delegates

		public delegate void DraraVanSharePointCallback(Object sender);
		public delegate void DraraVanSharePointCallback2(Object sender, Object data);

#endregion // Delegates


#region Constructors

		/// <summary>
		/// Dereferences container, so passing null throws; Uri and login type are copied once here
		/// and do not follow later changes to the container.
		/// </summary>
		public BaseConnector(IActivityReporter activityReporter, BaseConnector container)
		{
			mActivityReporter = activityReporter;
			mContainer = container;
			mUri = mContainer.Uri;
			mLoginType = mContainer.LoginType;
		}

		public BaseConnector(IActivityReporter activityReporter, BaseConnector container, string id)
		{
			mActivityReporter = activityReporter;
			mContainer = container;
			mUri = mContainer.Uri;
			mLoginType = mContainer.LoginType;
			mID = id;
		}

		/// <summary>
		/// Takes Uri and login type from the container, as the other container overloads do.
		/// </summary>
		public BaseConnector(IActivityReporter activityReporter, BaseConnector container, XmlNode node)
		{
			mContainer = container;
			mUri = mContainer.Uri;
			mLoginType = mContainer.LoginType;
		}

		/// <summary>
		/// Login type keeps its field default of WindowsAuthentication; unlike the Uri setter this
		/// accepts a null Uri.
		/// </summary>
		public BaseConnector(IActivityReporter activityReporter, Uri uri)
		{
			mActivityReporter = activityReporter;
			mUri = uri;
		}
		public BaseConnector(IActivityReporter activityReporter, LoginTypes loginType, Uri uri)
		{
			mActivityReporter = activityReporter;
			mLoginType = loginType;
			mUri = uri;
		}
		public BaseConnector(IActivityReporter activityReporter, LoginTypes loginType, Uri uri, string id)
		{
			mActivityReporter = activityReporter;
			mLoginType = loginType;
			mUri = uri;
			mID = id;
		}

#endregion // Constructors


#region Protected Methods

		
		/// <summary>
		/// A missing attribute yields an empty string, DateTime.MinValue, or a null mUri for Url.
		/// Dates are parsed with Convert.ToDateTime, marked as UTC and converted to local time,
		/// mirroring toXml, which writes UTC text. So a Modified value written at 12:00 UTC reads
		/// back as local time, for example 14:00 at UTC+2. A malformed date or Url throws.
		/// </summary>
		protected virtual void build(XmlNode node)
		{
			XmlAttributeCollection attrs = node.Attributes;

			XmlNode url = attrs.GetNamedItem(cUrl);
			XmlNode id = attrs.GetNamedItem(cID);
			XmlNode createdon = attrs.GetNamedItem(cCreatedOn);
			XmlNode createdby = attrs.GetNamedItem(cCreatedBy);
			XmlNode modifiedon = attrs.GetNamedItem(cModifiedOn);
			XmlNode modifiedby = attrs.GetNamedItem(cModifiedBy);
			XmlNode persistantContainerID = attrs.GetNamedItem(cContainerID);
			XmlNode persistantContainerDisplayName = attrs.GetNamedItem(cContainerDisplayName);

			mUri = (url == null) ? null : new Uri(url.Value);
			mID = (id == null) ? "" : id.Value;
			mCreatedOn = (createdon == null) ? DateTime.MinValue : DateTime.SpecifyKind(System.Convert.ToDateTime(createdon.Value), DateTimeKind.Utc).ToLocalTime();
			mCreatedBy = (createdby == null) ? "" : createdby.Value;
			mModifiedOn = (modifiedon == null) ? DateTime.MinValue : DateTime.SpecifyKind(System.Convert.ToDateTime(modifiedon.Value), DateTimeKind.Utc).ToLocalTime();
			mModifiedBy = (modifiedby == null) ? "" : modifiedby.Value;
			mPersistentContainerID = (persistantContainerID == null) ? "" : persistantContainerID.Value;
			mPersistentContainerDisplayName = (persistantContainerDisplayName == null) ? "" : persistantContainerDisplayName.Value;
		}

		/// <summary>
		/// Sets success to true and login cancelled to false
		/// </summary>
		protected void initializeCallStates()
		{
			// Call before each operation so a failure or cancellation left over from the previous
			// call is not reported again.
			mSuccess = true;
			mCancelled = false;
		}

		/// <summary>
		/// Uri escaping only covers the base part; any space still in the joined string, such as
		/// one in the suffix, becomes %20.
		/// </summary>
		protected string generateURL(Uri uri, string suffix)
		{
			string url = uri.AbsoluteUri + suffix;
			url = url.Replace(" ", "%20");
			return url;
		}


		/// <summary>
		/// Returns null when there is no system proxy or when the proxy reports mUri itself, which
		/// means a direct connection. Otherwise it prompts once for proxy credentials through
		/// WindowsLogin and assigns the stored credentials to the proxy on every call. A cancelled
		/// prompt leaves sProxyCredentials null, so the next call prompts again.
		/// </summary>
		protected IWebProxy generateProxy()
		{
			IWebProxy p = WebRequest.DefaultWebProxy;
			if (p != null)
			{
				if (sProxyCredentials == null)
				{
					// before we proceed, ask the proxy for the url, if it matches the current, then return null
					Uri ourl = p.GetProxy(mUri);
					if (ourl.Equals(mUri))
						return null;

					WindowsLogin wl = new WindowsLogin(ourl);
					if (wl.GetCredentials() == System.Windows.Forms.DialogResult.OK)
					{
						// An empty password selects the current user's default network credentials
						// instead of building a NetworkCredential.
						if (wl.Password != null && wl.Password.Length > 0)
							createTemporaryProxyCredentials(ourl, wl.Name, wl.Password, wl.Domain);
						else
							sProxyCredentials = CredentialCache.DefaultNetworkCredentials;
					}
				}
				p.Credentials = sProxyCredentials;
			}
			return p;
		}


		/// <summary>
		/// Each call creates a fresh XmlDocument and the element is not appended to it; innerXml
		/// must be a well-formed fragment or setting InnerXml throws.
		/// </summary>
		protected virtual XmlNode generateNode(string name, string innerXml)
		{
			XmlDocument doc = new XmlDocument();
			XmlNode node = doc.CreateNode(XmlNodeType.Element, name, "");
			node.InnerXml = innerXml;
			return node;
		}


		/// <summary>
		/// For SharePointForms logins only the cookie container, found by exact Uri, is attached,
		/// and the method returns without setting credentials. If none is stored, the problem is
		/// reported and logged and the proxy is left without cookies. Other login types
		/// pre-authenticate with the resolved Credentials.
		/// </summary>
		protected void setAuthentication(SoapHttpClientProtocol ws)
		{
			ws.UserAgent = _sUserAgent;
			if (mLoginType == LoginTypes.SharePointForms)
			{
				if (sAuthenticationCookieContainers.ContainsKey(mUri))
				{
					ws.CookieContainer = sAuthenticationCookieContainers[mUri] as CookieContainer;
				}
				else
				{
					Message = string.Format("Login type is 'SharePoint Form' but there is no cookie container for url {0}", mUri.ToString());
					Logger.LogMessage(string.Format("Login type is 'SharePoint Form' but there is no cookie container for url {0}", mUri.ToString()));
				}
				return;
			}

			ws.PreAuthenticate = true;
			ws.Credentials = Credentials;
		}
		/// <summary>
		/// Uses credentials regardless of login type; no cookie container is attached here.
		/// </summary>
		protected void setAuthentication(WebRequest webRequest)
		{
			webRequest.PreAuthenticate = true;
			webRequest.Credentials = Credentials;
		}

		/// <summary>
		/// Empty name or password returns early and keeps the previous proxy credentials. A domain
		/// equal to the Uri's host is dropped, so host "srv" with domain "srv" produces a
		/// credential with an empty domain.
		/// </summary>
		protected static void createTemporaryProxyCredentials(Uri uri, string name, string password, string domain)
		{
			Logger.EnteringMethod();
			if (name == null || name.Length == 0)
				return;
			if (password == null || password.Length == 0)
				return;
			string d = domain;
			if (uri.Host == domain)
				d = "";

			sProxyCredentials = new NetworkCredential(name, password, d);
			Logger.ExitingMethod();
		}

		/// <summary>
		/// Same rules as createTemporaryProxyCredentials, but the result is stored per host through
		/// AddCredentials, so it replaces any earlier credentials for that host.
		/// </summary>
		protected static void createTemporaryCredentials(Uri uri, string name, string password, string domain)
		{
			Logger.EnteringMethod();
			if (name == null || name.Length == 0)
				return;
			if (password == null || password.Length == 0)
				return;
			string d = domain;
			if (uri.Host == domain)
				d = "";

			NetworkCredential nc = new NetworkCredential(name, password, d);
			AddCredentials(uri, nc);
			Logger.ExitingMethod();
		}

		/// <summary>
		/// A new GUID is appended on each call, so every id is unique even for the same Uri and can
		/// serve as a distinct async user state.
		/// </summary>
		protected string getSiteAsyncID()
		{
			return mUri.ToString() + cAsyncIDSeparator + Guid.NewGuid().ToString();
		}
		protected string getSearchAsyncID()
		{
			return mUri.ToString() + cAsyncIDSeparator + Guid.NewGuid().ToString();
		}
		/// <summary>
		/// Inserts the list id between the Uri and the GUID, each part joined by cAsyncIDSeparator.
		/// </summary>
		protected string getListAsyncID()
		{
			return mUri.ToString() + cAsyncIDSeparator + mID + cAsyncIDSeparator + Guid.NewGuid().ToString();
		}
		protected string getItemAsyncID()
		{
			return mUri.ToString() + cAsyncIDSeparator + DynamicContainerID + cAsyncIDSeparator + mID + Guid.NewGuid().ToString();
		}

		/// <summary>
		/// True for a protocol error with status 401 or 403; any other status or a non-HTTP failure
		/// gives false.
		/// </summary>
		protected bool IsNotAuthorizedException(WebException webex)
		{
			if (webex.Status == WebExceptionStatus.ProtocolError)
				if (webex.Response is HttpWebResponse)
				{
					HttpWebResponse hwrsp = webex.Response as HttpWebResponse;
					return hwrsp.StatusCode == HttpStatusCode.Forbidden ||
						hwrsp.StatusCode == HttpStatusCode.Unauthorized;
				}
				else
					return false;
			return false;
		}

		/// <summary>
		/// Scans only the direct children of n named "rs:data" or "Result" and collects their
		/// direct "z:row" children. Names are compared with the literal prefix, so the same element
		/// under another prefix is not matched. Returns an empty list when nothing matches.
		/// </summary>
		protected List<XmlNode> getRows(XmlNode n)
		{
			List<XmlNode> rows = new List<XmlNode>();
			foreach (XmlNode node in n)
				if (node.Name.Equals("rs:data") || node.Name.Equals("Result"))
					foreach (XmlNode row in node)
						if (row.Name.Equals("z:row"))
							rows.Add(row);
			return rows;
		}

		/// <summary>
		/// Parses the whole builder text as one XML document and returns its root; malformed text
		/// makes LoadXml throw.
		/// </summary>
		protected XmlNode buildPackage(StringBuilder sb)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(sb.ToString());
			XmlNode package = doc.DocumentElement;
			return package;
		}

		/// <summary>
		/// Dates are written as UTC using DateTime.ToString with the current culture, the form
		/// build parses back; mUri must not be null here.
		/// </summary>
		protected virtual void toXml(XmlTextWriter w)
		{
			w.WriteAttributeString(cUrl, mUri.ToString());
			w.WriteAttributeString(cID, mID);
			w.WriteAttributeString(cCreatedOn, mCreatedOn.ToUniversalTime().ToString());
			w.WriteAttributeString(cCreatedBy, mCreatedBy);
			w.WriteAttributeString(cModifiedOn, mModifiedOn.ToUniversalTime().ToString());
			w.WriteAttributeString(cModifiedBy, mModifiedBy);
			w.WriteAttributeString(cContainerID, mPersistentContainerID);
			w.WriteAttributeString(cContainerDisplayName, mPersistentContainerDisplayName);
		}

		/// <summary>
		/// Wraps the attributes in a "BaseConnector" element; derived classes add their own
		/// attributes by overriding toXml. No XML declaration is written because WriteStartDocument
		/// is not called.
		/// </summary>
		public string ToXml()
		{
			StringWriter sw = new StringWriter();
			XmlTextWriter w = new XmlTextWriter(sw);
			w.WriteStartElement("BaseConnector");
			toXml(w);
			w.WriteEndElement();
			return sw.ToString();
		}

		/// <summary>
		/// Empty until something sets mDisplayName, and cleared again whenever Uri is reassigned.
		/// </summary>
		public override string ToString()
		{
			return mDisplayName;
		}
#endregion // Protected Methods


		#region P/Invoke stuff

		/// <summary>
		/// Layouts for the per-connection option structures of the Windows internet API. The value
		/// union overlays FILETIME, int and pointer at offset 0, so only the member matching
		/// m_Option holds meaningful data.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
		public struct InternetConnectionOption
		{
			public PerConnOption m_Option;
			/// <summary>
			/// Computed once with Marshal.SizeOf for the sequential layout above.
			/// </summary>
			static readonly int Size = Marshal.SizeOf(typeof(InternetConnectionOption));

			[StructLayout(LayoutKind.Explicit)]
			public struct InternetConnectionOptionValue
			{
				[FieldOffset(0)]
				public System.Runtime.InteropServices.ComTypes.FILETIME m_FileTime;

				[FieldOffset(0)]
				public int m_Int;

				[FieldOffset(0)]
				public IntPtr m_StringPtr;
			}

			public InternetConnectionOptionValue m_Value;
		};

		public enum InternetOption : uint
		{
			INTERNET_OPTION_PER_CONNECTION_OPTION = 75,
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
		public struct InternetPerConnOptionList
		{
			public int dwSize; // size of the INTERNET_PER_CONN_OPTION_LIST struct
			public IntPtr szConnection; // connection name to set/query options
			public int dwOptionCount; // number of options to set/query
			public int dwOptionError; // on error, which option failed
			public IntPtr options;
		} // pOptions

		/// <summary>
		/// Values are bit flags and can be combined; for example PROXY_TYPE_DIRECT |
		/// PROXY_TYPE_PROXY is 3.
		/// </summary>
		[Flags]
		public enum PerConnFlags
		{
			PROXY_TYPE_DIRECT = 0x00000001,  // direct to net
			PROXY_TYPE_PROXY = 0x00000002,  // via named proxy
			PROXY_TYPE_AUTO_PROXY_URL = 0x00000004,  // autoproxy URL
			PROXY_TYPE_AUTO_DETECT = 0x00000008   // use autoproxy detection
		}

		public enum PerConnOption
		{
			INTERNET_PER_CONN_FLAGS = 1,
			INTERNET_PER_CONN_PROXY_SERVER = 2,
			INTERNET_PER_CONN_PROXY_BYPASS = 3,
			INTERNET_PER_CONN_AUTOCONFIG_URL = 4
		}

		/// <summary>
		/// Outcomes of a login attempt, with Unknown as the default value.
		/// </summary>
		public enum LoginResults
		{
			Unknown,
			LoggedIn,
			Unauthorized,
			NoInternet
		}
		#endregion
	}
}
