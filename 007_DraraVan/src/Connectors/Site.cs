/*
 * Talks to a SharePoint site through its ASMX web services: it tests and sets up a login, reads
 * the site's title and description, users, groups and lists, walks its sub sites and reads list
 * schemas one after another. Each request is started asynchronously through a generated service
 * proxy and returns at once. The result arrives in a callback_ method, which parses the XML into
 * the Members, Groups, Lists or SubSites collections, records any failure in the shared success,
 * authorization and Message state, and raises the matching ...Completed event. Login runs as a
 * queue. TestConnection checks that the host is reachable, internalTestConnection counts attempts
 * and prompts, executeLoginPackage tries Windows authentication before forms login, and the login
 * callbacks either finish or loop back into internalTestConnection. Recursive sub site walks
 * create child Site objects, track the running ones on a board keyed by address, and report
 * completion upward when the board empties.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Runtime.InteropServices;
using System.Xml;

namespace DraraVan.Connectors {
    public class Site : Connectors.BaseConnector  {

        #region Constants
        protected const string cWSSAuthenticationASMX = "_vti_bin/authentication.asmx";
        protected const string cWSSWebsASMX = "_vti_bin/Webs.asmx";
        #endregion

        #region External API
        // wininet's connection check, made with a socket: can a connection to the server be opened?
        private static bool InternetCheckConnection( string uri, int flags, int reservedValue ) {
            Uri u = new Uri( uri );
            try { using ( new System.Net.Sockets.TcpClient( u.Host, u.Port ) ) { return true; } }
            catch ( System.Net.Sockets.SocketException ) { return false; }
        }
        #endregion

        #region Events
        /// <summary>
        /// Raised with this Site as sender whenever a connection test or login flow stops, whether
        /// it succeeded, was cancelled or failed; handlers read the outcome from the success,
        /// authorization and Message state set just before.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback TestConnectionCompleted;

        public event Connectors.BaseConnector.DraraVanSharePointCallback GetInformationCompleted;

        /// <summary>
        /// Raised by both member callbacks, the e-mail lookup and the full user read.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback GetMembersCompleted;

        public event Connectors.BaseConnector.DraraVanSharePointCallback GetGroupsCompleted;

        public event Connectors.BaseConnector.DraraVanSharePointCallback GetListsCompleted;

        /// <summary>
        /// Raised once for each sub site parsed from a web collection. In recursive walks every
        /// ancestor forwards it, so listeners on the root hear about sites at every depth.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback GetSubSiteCompleted;

        /// <summary>
        /// Raised with this Site when its sub site walk ends;
        /// callback_RecursiveGetSubSitesCompleted also raises it with a child Site as sender.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback GetSubSitesCompleted;

        /// <summary>
        /// ReadSchemaCompleted fires once per list with that List as sender; ReadSchemasCompleted
        /// fires once with this Site after the last queued list.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback ReadSchemaCompleted;

        public event Connectors.BaseConnector.DraraVanSharePointCallback ReadSchemasCompleted;
        #endregion

        #region Properties
        private bool mStoreCredentials = false;
        public bool StoreCredentials {
            get {
                return mStoreCredentials;
            }
            set {
                mStoreCredentials = value;
            }
        }

        /// <summary>
        /// Filled by the user collection callback. The Uri setter and every member request clear it
        /// before starting, so it holds only the latest result.
        /// </summary>
        private System.Collections.Generic.List<Member> mMembers = new System.Collections.Generic.List<Member>();
        public System.Collections.Generic.List<Member> Members {
            get {
                return mMembers;
            }
        }

        /// <summary>
        /// Filled by the group collection callback; cleared by the Uri setter, GetGroups and
        /// GetMembersAndGroups before their requests.
        /// </summary>
        private System.Collections.Generic.List<Group> mGroups = new System.Collections.Generic.List<Group>();
        public System.Collections.Generic.List<Group> Groups {
            get {
                return mGroups;
            }
        }

        /// <summary>
        /// Replaced as a whole in the GetLists callback. ReadSchemas draws its work from here, so
        /// GetLists must have completed first.
        /// </summary>
        private System.Collections.Generic.List<List> mLists = new System.Collections.Generic.List<List>();
        public System.Collections.Generic.List<List> Lists {
            get {
                return mLists;
            }
        }

        /// <summary>
        /// Lists still waiting for ReadSchema, taken from the front one at a time; _activeDefine
        /// holds the list whose schema is being read.
        /// </summary>
        private System.Collections.Generic.List<List> _listsToDefine = new System.Collections.Generic.List<List>();
        /// <summary>
        /// Holds direct children only; deeper sites live in each child's own SubSites.
        /// </summary>
        private System.Collections.Generic.List<Site> mSubSites = new System.Collections.Generic.List<Site>();
        public System.Collections.Generic.List<Site> SubSites {
            get {
                return mSubSites;
            }
        }

        private Connectors.List _activeDefine;
        /// <summary>
        /// Set by GetSubSites and read by its callback to decide whether to descend into each
        /// child.
        /// </summary>
        private bool mGetSubSitesIsRecursive;
        public bool GetSubSitesIsRecursive {
            get {
                return mGetSubSitesIsRecursive;
            }
        }

        /// <summary>
        /// Depth budget for recursive walks. Each child gets one less, and a negative value never
        /// reaches zero, which gives unlimited depth.
        /// </summary>
        private int mGetSubSitesRecursiveLimit = 1;
        public int GetSubSitesRecursiveLimit {
            get {
                return mGetSubSitesRecursiveLimit;
            }
        }

        public override System.Uri Uri {
            get {
                return base.Uri;
            }
            set {
                // The address is normalised before it is stored, and the display name is derived
                // from it again. Cached members, groups and lists are dropped because they
                // belonged to the previous site; SubSites is not cleared here.
                base.Uri = Utilities.General.EnsureContainerUri( value );
                buildDisplayName();

                mMembers.Clear();
                mGroups.Clear();
                mLists.Clear();
            }
        }

        /// <summary>
        /// Returns the stored field directly rather than going through the overridden Uri getter.
        /// </summary>
        public override System.Uri DisplayUri {
            get {
                return mUri;
            }
        }
        #endregion

        #region Fields (private)
        /// <summary>
        /// Login strategies still to try in the current round. executeLoginPackage fills it, and
        /// the Windows authentication callback dequeues the next one after a 401.
        /// </summary>
        private System.Collections.Generic.Queue<System.Action<Site>> mLoginQueue = new System.Collections.Generic.Queue<System.Action<Site>>();
        /// <summary>
        /// Children whose recursive walk is still running, keyed by Uri.ToString(); this Site's
        /// walk is complete when the board is empty.
        /// </summary>
        private System.Collections.Generic.Dictionary<string, Site> mSubSiteBoard = new System.Collections.Generic.Dictionary<string, Site>();
        private System.Collections.Generic.Dictionary<string, Connectors.List> mReadListBoard = new System.Collections.Generic.Dictionary<string, Connectors.List>();
        #endregion


        /// <summary>
        /// Kept in a field rather than a local because callback_loginSPForm_Completed reads its
        /// CookieContainer after a successful login and then disposes it.
        /// </summary>
        private DraraVan.WSSAuthentication.Authentication mAuthentication;
        /// <summary>
        /// One delegate instance per handler, created in each constructor. The same objects
        /// attached to children and lists can then be detached again with -=.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _getSubSiteCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback _getSubSitesCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback _readListSchemaCompletedHandler;

        /// <summary>
        /// Builds a Site from an address only; buildDisplayName takes the display name from the
        /// last path segment.
        /// </summary>
        public Site( DraraVan.Utilities.IActivityReporter activityReporter, System.Uri uri )
            : base( activityReporter, Utilities.General.EnsureContainerUri( uri ) ) {
            _getSubSiteCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSiteCompleted );
            _getSubSitesCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSitesCompleted );
            _readListSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_ReadListSchemaCompleted );

            buildDisplayName();
        }

        /// <summary>
        /// Used for sub sites found in a web collection. The display name comes from the node's
        /// title attribute, and buildDisplayName is not called, so this constructor does not set
        /// the persistent container name.
        /// </summary>
        public Site( DraraVan.Utilities.IActivityReporter activityReporter, System.Uri uri, XmlNode n )
            : base( activityReporter, Utilities.General.EnsureContainerUri( uri ) ) {
            _getSubSiteCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSiteCompleted );
            _getSubSitesCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSitesCompleted );
            _readListSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_ReadListSchemaCompleted );

            build( n );
        }

        /// <summary>
        /// Same as the address-only constructor, but also passes a login type to the base; Login
        /// checks that type against SharePointForms.
        /// </summary>
        public Site( Utilities.IActivityReporter activityReporter, BaseConnector.LoginTypes loginType, System.Uri uri )
            : base( activityReporter, loginType, Utilities.General.EnsureContainerUri( uri ) ) {
            _getSubSiteCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSiteCompleted );
            _getSubSitesCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_GetSubSitesCompleted );
            _readListSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback( callback_ReadListSchemaCompleted );

            buildDisplayName();
        }

        /// <summary>
        /// If the title attribute is missing, mDisplayName keeps whatever value it had.
        /// </summary>
        private void build( XmlNode n ) {
            XmlAttribute attrTitle = n.Attributes[cTitle];
            if ( attrTitle != null ) {
                mDisplayName = attrTitle.Value;
            }
        }

        private void buildDisplayName() {
            mDisplayName = "";

            if ( mUri != null ) {
                Uri uri = new Uri( mUri, ".." );
                mPersistentContainerDisplayName = uri.ToString();

                string[] segments = mUri.Segments;
                if ( segments.Length > 0 ) {
                    mDisplayName = segments[segments.Length - 1];
                    if ( mDisplayName.EndsWith( "/" ) ) {
                        mDisplayName = mDisplayName.Substring( 0, mDisplayName.Length - 1 );
                    }

                    mDisplayName = Uri.UnescapeDataString( mDisplayName );
                    // A root address has only the segment /, which trims to an empty name, so the
                    // full address is shown instead.
                    if (mDisplayName.Length == 0) {
                        mDisplayName = mUri.ToString();
                    }
                }
            }
        }
        

        #region Private / Authentication / Authorization
        private bool loginNTLM( System.ComponentModel.AsyncOperation op ) {
            Utilities.Logger.EnteringMethod();

            // Without an Authorization in the operation there are no credentials to try, so the
            // round cannot start.
            Connectors.UserStates.Authorization auth = getAuthorization( op );
            if ( auth == null ) {
                return Utilities.Logger.ExitingMethod( false );
            }

            // Fetching the list collection serves as the login probe. A successful reply in
            // callback_loginNTLM_GetListCollectionCompleted is what marks Windows authentication
            // as working.
            DraraVan.WSSLists.Lists lists = new DraraVan.WSSLists.Lists();
            setAuthentication( lists );
            lists.Url = mUri + cWSSListsASMX;
            lists.Proxy = generateProxy();

            lists.GetListCollectionCompleted += new DraraVan.WSSLists.GetListCollectionCompletedEventHandler( callback_loginNTLM_GetListCollectionCompleted );
            try {
                // The Authorization is the call's user state; the callback maps it back to the
                // operation through ResolveUserState. Only errors thrown while starting the call
                // are caught here; server errors arrive in the callback.
                lists.GetListCollectionAsync( auth );
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return Utilities.Logger.ExitingMethod( false );
            }
            finally {
                if ( lists != null ) {
                    lists.Dispose();
                    lists = null;
                }
            }

            return Utilities.Logger.ExitingMethod( true );
        }

        private bool loginSPForm( System.ComponentModel.AsyncOperation op ) {
            Utilities.Logger.EnteringMethod();

            Connectors.UserStates.Authorization auth = getAuthorization( op );
            if ( auth == null ) {
                return Utilities.Logger.ExitingMethod( false );
            }

            // Replaces any earlier proxy object; the completion callback disposes it and sets the
            // field to null.
            mAuthentication = new DraraVan.WSSAuthentication.Authentication();
            mAuthentication.Url = mUri + cWSSAuthenticationASMX;
            mAuthentication.Proxy = generateProxy();
            mAuthentication.AllowAutoRedirect = true;

            mAuthentication.LoginCompleted += new DraraVan.WSSAuthentication.LoginCompletedEventHandler( callback_loginSPForm_Completed );
            try {
                string login = auth.Username;
                string domain = auth.Domain;
                if ( domain != null && domain.Length > 0 ) {
                    login = domain + "\\" + auth.Username;
                }
                mAuthentication.LoginAsync( login, auth.Password, auth );
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return Utilities.Logger.ExitingMethod( false );
            }

            return Utilities.Logger.ExitingMethod( true );
        }

        private void executeLoginPackage( System.ComponentModel.AsyncOperation op ) {
            // Clearing first discards strategies left from an earlier round, so every round starts
            // with both.
            mLoginQueue.Clear();

            // The closures capture op, so a strategy run later from the queue reuses the same
            // operation and Authorization.
            System.Action<Site> loginNTLM = delegate( Site s ) { s.loginNTLM( op ); };
            System.Action<Site> loginSPForm = delegate( Site s ) { s.loginSPForm( op ); };

            // Order matters. Windows authentication runs first and forms login stays queued; forms
            // login is dequeued only when the Windows attempt fails with 401.
            mLoginQueue.Enqueue( loginNTLM );
            mLoginQueue.Enqueue( loginSPForm );

            // Only the first strategy starts now; the completion callback drives the rest.
            mLoginQueue.Dequeue().Invoke( this );
        }

        private bool internalTestConnection( System.ComponentModel.AsyncOperation op ) {
            Utilities.Logger.EnteringMethod();

            #region check proxy requirements
            // sIsProxyAuthorized is static, so one successful proxy login covers every connector.
            // ProxyLogin, which shows a dialog, runs only while the flag is false, including after
            // a 407 has reset it in a login callback.
            if ( !sIsProxyAuthorized && !ProxyLogin() ) {
                mSuccess = false;
                Message = "The client is configured to use a proxy server, which is requesting authentication.";
                Utilities.Logger.LogMessage( "The client is configured to use a proxy server, which is requesting authentication." );
                if ( TestConnectionCompleted != null ) {
                    TestConnectionCompleted( this );
                }
                return Utilities.Logger.ExitingMethod( false );
            }
            #endregion

            #region verify user state contains an authorization object
            Connectors.UserStates.Authorization auth = getAuthorization( op );
            if ( auth == null ) {
                Message = "Unable to get authorization from user state";
                Utilities.Logger.LogMessage( "Unable to get authorization from user state" );
                return Utilities.Logger.ExitingMethod( false );
            }
            #endregion

            #region login attempt exceeds max attempts?
            // Attempts counts login rounds. With MaxAttempts 3, the first call sees 0, skips the
            // prompt and makes it 1. Each failed round re-enters here, prompts, and raises the
            // count to 2 and then 3. The next entry stops with MaximumLoginAttempts, so there are
            // three rounds and two prompts.
            if ( auth.Attempts >= auth.MaxAttempts ) {
                mSuccess = false;
                mIsAuthorized = false;
                // The operation is removed on this final path, releasing its Authorization.
                RemoveAsyncOperation( op );
                ErrorCode = ErrorCodes.MaximumLoginAttempts;
                Message = "Maximum number of login attemps has been reached";
                Utilities.Logger.LogMessage( "Maximum number of login attemps has been reached" );
                if ( TestConnectionCompleted != null ) {
                    TestConnectionCompleted( this );
                }
                return Utilities.Logger.ExitingMethod( false );
            }
            #endregion

            #region if login has already been attempted, prompt for credentials
            // The first round uses whatever credentials TestConnection collected. Later rounds ask
            // the user, and UILogin writes the new values into auth for the next round.
            if ( auth.Attempts > 0 ) {
                if ( !UILogin( auth ) ) {
                    mSuccess = false;
                    mIsAuthorized = false;
                    RemoveAsyncOperation( op );
                    Message = "The user cancelled the login operation";
                    Utilities.Logger.LogMessage( "The user cancelled the login operation" );
                    if ( TestConnectionCompleted != null ) {
                        TestConnectionCompleted( this );
                    }
                    return Utilities.Logger.ExitingMethod( false );
                }
            }
            #endregion

            // The count rises before the round starts, so a failure callback that re-enters this
            // method sees the round already counted.
            auth.Attempts++;
            executeLoginPackage( op );

            return Utilities.Logger.ExitingMethod( true );
        }
        #endregion

        #region Public Methods
        public bool TestConnection() {
            Utilities.Logger.EnteringMethod();

            Message = "Testing connection...";

            // Resets per-call state before the checks below write to it.
            initializeCallStates();
            if ( mUri == null ) {
                mSuccess = false;
                mIsAuthorized = false;

                Message = "Server URL is null: aborting";
                Utilities.Logger.LogMessage( "Server URL is null: aborting" );
                return Utilities.Logger.ExitingMethod( false, "mUri == null" );
            }

            Message = "... wake up " + mUri;

            // check for a conncetion
            System.Boolean bNetworkAvailable = InternetCheckConnection( mUri.ToString(), 1, 0 );
            // The reachability probe runs before any credentials are gathered. An unreachable host
            // ends the test here, and the failure is reported only through the false return and
            // Message.
            if ( !bNetworkAvailable ) {
                mSuccess = false;
                mIsAuthorized = false;

                Message = String.Format( "The server was not found: {0}" +
                                         "\r\n" +
                                         "\r\n" +
                                         "You may also want to check your security settings. " +
                                         "If your computer restricts applications from communicating on the network " +
                                         "you may have to add this process to its 'allowed' list.", 
                                         mUri.ToString() );

                Utilities.Logger.LogMessage( String.Format( "The server was not found: {0}" +
                                                            "\r\n" +
                                                            "\r\n" +
                                                            "You may also want to check your security settings. " +
                                                            "If your computer restricts applications from communicating on the network " +
                                                            "you may have to add this process to its 'allowed' list.",
                                                            mUri.ToString() ) );

                return Utilities.Logger.ExitingMethod( false );
            }

            // The Authorization is keyed by the site address and travels as the operation's user
            // state through every login round that follows.
            Connectors.UserStates.Authorization auth = new Connectors.UserStates.Authorization( mUri.ToString() );
            System.ComponentModel.AsyncOperation op = System.ComponentModel.AsyncOperationManager.CreateOperation( auth );
            // Registered so later callbacks can resolve the operation. It is removed on success,
            // at the attempts limit or on cancellation.
            AddAsyncOperation( op );

            Utilities.WindowsLogin wl = new Utilities.WindowsLogin(mUri);
            // Only when GetCredentials returns DialogResult.None are its name, password and domain
            // copied into the Authorization and registered as temporary credentials. The first
            // round then runs with them without a prompt; any other result leaves auth empty.
            if(wl.GetCredentials() == System.Windows.Forms.DialogResult.None) {
                auth.Domain = wl.Domain;
                auth.Username = wl.Name;
                auth.Password = wl.Password;
                createTemporaryCredentials(mUri, wl.Name, wl.Password, wl.Domain);
            }

            return internalTestConnection( op );
        }


        /// <summary>
        /// Asks the user for credentials for the proxy that serves mUri; GetProxy returns the
        /// destination itself when the proxy is bypassed for it.
        /// </summary>
        public bool ProxyLogin() {
            Utilities.Logger.EnteringMethod();

            Message = "Proxy Login";
			if ( WebRequest.DefaultWebProxy == null ) {
                Utilities.Logger.LogMessage( "Proxy authentication was requested but the default web proxy object is not available." );
				return false;
			}

            Uri puri = WebRequest.DefaultWebProxy.GetProxy( mUri );

			Utilities.WindowsLogin wl = new Utilities.WindowsLogin( puri );
			wl.AlwaysDisplay = true;
			wl.Caption = "Proxy Server Authentication";

			System.Windows.Forms.DialogResult result = wl.Show();
			// Cancelling sets mCancelled and leaves sIsProxyAuthorized false, so the next
			// connection test prompts again.
			if ( result != System.Windows.Forms.DialogResult.OK ) {
                mCancelled = true;
                return Utilities.Logger.ExitingMethod( false );
            }

            // Both branches register temporary proxy credentials; SaveChecked only chooses the
            // argument passed to SaveCredentialsToSystem.
            if ( wl.SaveChecked ) {
                if ( wl.CanSaveCredentialsToSystem ) {
                    wl.SaveCredentialsToSystem( true );
                }
                createTemporaryProxyCredentials( puri, wl.Name, wl.Password, wl.Domain );
            }
            else {
                if ( wl.CanSaveCredentialsToSystem ) {
                    wl.SaveCredentialsToSystem( false );
                }
                createTemporaryProxyCredentials( puri, wl.Name, wl.Password, wl.Domain );
            }

			// Once this static flag is set, internalTestConnection skips the proxy prompt for all
			// connectors until a 407 clears it.
			BaseConnector.sIsProxyAuthorized = true;

            return Utilities.Logger.ExitingMethod( true );
        }


        /// <summary>
        /// Prompts with empty fields using a throwaway Authorization; the result survives only
        /// through the credentials it registers. mUri must be set, because ToString on null throws.
        /// </summary>
        public bool UILogin() {
            return UILogin( new Connectors.UserStates.Authorization( mUri.ToString() ) );
        }

        private bool UILogin( Connectors.UserStates.Authorization auth ) {
            Utilities.Logger.EnteringMethod();

            Message = "UI Login";

            initializeCallStates();

            // Existing values prefill the dialog, so a retry shows the credentials that were just
            // tried.
            Utilities.WindowsLogin wl = new Utilities.WindowsLogin( mUri );
            if ( auth.Domain != null )
                wl.Domain = auth.Domain;
            if ( auth.Username != null )
                wl.Name = auth.Username;
            if ( auth.Password != null )
                wl.Password = auth.Password;
            wl.AlwaysDisplay = true;

            System.Windows.Forms.DialogResult result = wl.Show();
            if ( result != System.Windows.Forms.DialogResult.OK ) {
                mCancelled = true;
                return Utilities.Logger.ExitingMethod( false );
            }

            // Writing the values back into auth is what lets the next login round use the new
            // credentials.
            auth.Username = wl.Name;
            auth.Password = wl.Password;
            auth.Domain = wl.Domain;

            // Credentials are registered for mUri in both branches; the checkbox only decides the
            // flag given to SaveCredentialsToSystem.
            if ( wl.SaveChecked ) {
                if ( wl.CanSaveCredentialsToSystem ) {
                    wl.SaveCredentialsToSystem( true );
                }

                createTemporaryCredentials( mUri, wl.Name, wl.Password, wl.Domain );
            }
            else {
                if ( wl.CanSaveCredentialsToSystem ) {
                    wl.SaveCredentialsToSystem( false );
                }

                createTemporaryCredentials( mUri, wl.Name, wl.Password, wl.Domain );
            }

            return Utilities.Logger.ExitingMethod( true );
        }


        public bool Login( string domain, string login, string password ) {
            Utilities.Logger.EnteringMethod();

            Message = "Login";

            initializeCallStates();

            // Only a SharePointForms connector can use this; any other login type returns false
            // without contacting the server.
            if ( mLoginType != LoginTypes.SharePointForms ) {
                return Utilities.Logger.ExitingMethod( false );
            }

            mAuthentication = new DraraVan.WSSAuthentication.Authentication();
            mAuthentication.Url = mUri + cWSSAuthenticationASMX;
            mAuthentication.Proxy = generateProxy();

            mAuthentication.LoginCompleted += new DraraVan.WSSAuthentication.LoginCompletedEventHandler( callback_loginSPForm_Completed );

            string newLogin = login;
            if ( domain != null && domain.Length > 0 ) {
                newLogin = domain + "\\" + login;
            }

            try {
                // The operation carries the address string as its user state rather than an
                // Authorization. The result arrives in callback_loginSPForm_Completed, so a true
                // return only means the request was sent.
                System.ComponentModel.AsyncOperation op = System.ComponentModel.AsyncOperationManager.CreateOperation( mUri.ToString() );
                AddAsyncOperation( op );
                mAuthentication.LoginAsync( newLogin, password, op.UserSuppliedState );
                return Utilities.Logger.ExitingMethod( true );
            }
            catch ( WebException ex ) {
                mSuccess = false;
                Message = ex.Message;

                if ( IsNotAuthorizedException( ex ) ) {
                    mIsAuthorized = false;
                    return Utilities.Logger.ExitingMethod( false );
                }

                Utilities.Logger.LogException( ex );
                return Utilities.Logger.ExitingMethod( false );
            }
            catch ( Exception ex ) {
                mSuccess = false;
                Message = ex.Message;

                Utilities.Logger.LogException( ex );
                return Utilities.Logger.ExitingMethod( false );
            }
        }


        public bool GetInformation() {
            Utilities.Logger.EnteringMethod();

            Message = "Get Information";

            initializeCallStates();

            mMembers.Clear();

            DraraVan.WSSWebs.Webs ws = new DraraVan.WSSWebs.Webs();
            ws.Url = mUri + cWSSWebsASMX;
            setAuthentication( ws );
            ws.Proxy = generateProxy();

            ws.GetWebCompleted += new DraraVan.WSSWebs.GetWebCompletedEventHandler( callback_GetWebCompleted );
            try {
                string url = mUri.ToString();
                url = url.Substring( 0, url.Length - 1 );

                // The site async ID is the user state. The call returns at once, and
                // callback_GetWebCompleted fills in the name and description.
                ws.GetWebAsync( url, getSiteAsyncID() );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return false;
            }
            finally {
                if ( ws != null ) {
                    ws.Dispose();
                    ws = null;
                }
            }
        }


        /// <summary>
        /// Resolves e-mail addresses to user logins in one request; mMembers is cleared before it
        /// is sent.
        /// </summary>
        public bool GetMembers( System.Collections.Generic.List<string> emails ) {
            Utilities.Logger.EnteringMethod();

            Message = "Get Member";

            initializeCallStates();

            mMembers.Clear();

            DraraVan.WSSUserGroup.UserGroup ugs = new DraraVan.WSSUserGroup.UserGroup();
            ugs.Url = mUri + cWSSUserGroupASMX;
            setAuthentication( ugs );
            ugs.Proxy = generateProxy();

            ugs.GetUserLoginFromEmailCompleted += new DraraVan.WSSUserGroup.GetUserLoginFromEmailCompletedEventHandler( callback_GetUserLoginFromEmailCompleted );
            try {
                XmlDocument doc = new XmlDocument();
                XmlNode node = doc.CreateNode( XmlNodeType.Element, "Users", "" );

                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                foreach ( string email in emails ) {
                    sb.AppendFormat( "<User Email='{0}'/>", System.Security.SecurityElement.Escape( email ) );
                }

                // Assigning InnerXml parses the built string into User child elements of the Users
                // node.
                node.InnerXml = sb.ToString();

                // The AsyncOperation itself, created with the site ID, is passed as the user
                // state.
                System.ComponentModel.AsyncOperation op = System.ComponentModel.AsyncOperationManager.CreateOperation( getSiteAsyncID() );
                ugs.GetUserLoginFromEmailAsync( node, op );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return false;
            }
            finally {
                if ( ugs != null ) {
                    ugs.Dispose();
                    ugs = null;
                }
            }
        }


        /// <summary>
        /// Requests every user of the site; the callback parses them into Members and raises
        /// GetMembersCompleted.
        /// </summary>
        public bool GetMembers() {
            Utilities.Logger.EnteringMethod();

            Message = "Get Members";

            initializeCallStates();

            mMembers.Clear();

            DraraVan.WSSUserGroup.UserGroup ugs = new DraraVan.WSSUserGroup.UserGroup();
            ugs.Url = mUri + cWSSUserGroupASMX;
            setAuthentication( ugs );
            ugs.Proxy = generateProxy();

            ugs.GetAllUserCollectionFromWebCompleted += new DraraVan.WSSUserGroup.GetAllUserCollectionFromWebCompletedEventHandler( callback_GetAllUserCollectionFromWebCompleted );
            try {
                System.ComponentModel.AsyncOperation op = System.ComponentModel.AsyncOperationManager.CreateOperation( getSiteAsyncID() );
                ugs.GetAllUserCollectionFromWebAsync( op );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return false;
            }
            finally {
                if ( ugs != null ) {
                    ugs.Dispose();
                    ugs = null;
                }
            }
        }


        /// <summary>
        /// Requests every group of the site; the callback parses them into Groups and raises
        /// GetGroupsCompleted.
        /// </summary>
        public bool GetGroups() {
            Message = "Get Groups";

            initializeCallStates();

            mGroups.Clear();

            DraraVan.WSSUserGroup.UserGroup ugs = new DraraVan.WSSUserGroup.UserGroup();
            ugs.Url = mUri + cWSSUserGroupASMX;
            setAuthentication( ugs );
            ugs.Proxy = generateProxy();

            ugs.GetGroupCollectionFromWebCompleted += new DraraVan.WSSUserGroup.GetGroupCollectionFromWebCompletedEventHandler( callback_GetGroupCollectionFromWebCompleted );
            try {
                System.ComponentModel.AsyncOperation op = System.ComponentModel.AsyncOperationManager.CreateOperation( getSiteAsyncID() );
                ugs.GetGroupCollectionFromWebAsync( op );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException(ex);
                return false;
            }
            finally {
                if ( ugs != null ) {
                    ugs.Dispose();
                    ugs = null;
                }
            }
        }


        /// <summary>
        /// Sends the user and group requests back to back on one proxy with separate operations.
        /// The two replies raise GetMembersCompleted and GetGroupsCompleted separately, with no
        /// combined event, so a caller must wait for both. A failure in either clears the shared
        /// success flag.
        /// </summary>
        public bool GetMembersAndGroups() {
            Message = "Get Members and Groups";

            initializeCallStates();

            mMembers.Clear();
            mGroups.Clear();

            DraraVan.WSSUserGroup.UserGroup ugs = new DraraVan.WSSUserGroup.UserGroup();
            setAuthentication( ugs );
            ugs.Url = mUri + cWSSUserGroupASMX;
            ugs.Proxy = generateProxy();

            ugs.GetAllUserCollectionFromWebCompleted += new DraraVan.WSSUserGroup.GetAllUserCollectionFromWebCompletedEventHandler( callback_GetAllUserCollectionFromWebCompleted );
            ugs.GetGroupCollectionFromWebCompleted += new DraraVan.WSSUserGroup.GetGroupCollectionFromWebCompletedEventHandler( callback_GetGroupCollectionFromWebCompleted );
            try {
                System.ComponentModel.AsyncOperation op1 = System.ComponentModel.AsyncOperationManager.CreateOperation( getSiteAsyncID() );
                System.ComponentModel.AsyncOperation op2 = System.ComponentModel.AsyncOperationManager.CreateOperation( getSiteAsyncID() );
                ugs.GetAllUserCollectionFromWebAsync( op1 );
                ugs.GetGroupCollectionFromWebAsync( op2 );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException(ex);
                return false;
            }
            finally {
                if ( ugs != null ) {
                    ugs.Dispose();
                    ugs = null;
                }
            }
        }


        public bool GetSubSites( bool isRecursive, int recursiveLimit ) {
            initializeCallStates();

            // A recursive walk with no depth left stops at once, and the parent's callback treats
            // the false return as a child that never started. With limit 1, children are asked
            // with 0, all return false, and only direct children are listed.
            if ( isRecursive && recursiveLimit == 0 ) {
                return false;
            }

            mSuccess = true;
            Message = "Get Sub Sites";

            // The board and child list are emptied so a repeated walk starts afresh; children from
            // a previous walk are dropped, not updated.
            mSubSiteBoard.Clear();
            mSubSites.Clear();

            // Stored for the callback, which reads both when the collection arrives.
            mGetSubSitesIsRecursive = isRecursive;
            mGetSubSitesRecursiveLimit = recursiveLimit;

            DraraVan.WSSWebs.Webs ws = new DraraVan.WSSWebs.Webs();
            setAuthentication( ws );
            ws.Url = mUri + cWSSWebsASMX;
            ws.Proxy = generateProxy();

            ws.GetWebCollectionCompleted += new DraraVan.WSSWebs.GetWebCollectionCompletedEventHandler( callback_GetWebCollectionCompleted );
            try {
                ws.GetWebCollectionAsync( getSiteAsyncID() );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return false;
            }
            finally {
                if ( ws != null ) {
                    ws.Dispose();
                    ws = null;
                }
            }
        }


        /// <summary>
        /// mLists is not cleared here; the previous lists stay visible until the callback replaces
        /// them.
        /// </summary>
        public bool GetLists() {
            Message = "Getting Lists";

            initializeCallStates();

            DraraVan.WSSLists.Lists lists = new DraraVan.WSSLists.Lists();
            setAuthentication( lists );

            lists.Url = mUri + cWSSListsASMX;
            lists.Proxy = generateProxy();

            lists.GetListCollectionCompleted += new DraraVan.WSSLists.GetListCollectionCompletedEventHandler( callback_GetListCollectionCompleted );
            try {
                lists.GetListCollectionAsync( getSiteAsyncID() );
                return true;
            }
            catch ( Exception ex ) {
                Utilities.Logger.LogException( ex );
                return false;
            }
            finally {
                if ( lists != null ) {
                    lists.Dispose();
                    lists = null;
                }
            }
        }


        /// <summary>
        /// Unknown acts as a match-all filter; any other type keeps only lists of that type.
        /// _activeDefine is reset so no earlier list is treated as current.
        /// </summary>
        private void buildListsToDefine( Connectors.List.ListTypes filter ) {
            _listsToDefine.Clear();
            _activeDefine = null;

            foreach ( Connectors.List list in mLists ) {
                if ( filter == List.ListTypes.Unknown || list.ListType == filter ) {
                    _listsToDefine.Add( list );
                }
            }
        }

        /// <summary>
        /// Reads schemas one list at a time, with each completion triggering the next in
        /// callback_ReadListSchemaCompleted. It returns false with no events when no list matches,
        /// including when mLists is still empty; otherwise it returns what the first ReadSchema
        /// returns.
        /// </summary>
        public bool ReadSchemas( Connectors.List.ListTypes filter ) {
            buildListsToDefine( filter );

            if ( _listsToDefine.Count == 0 ) {
                return false;
            }

            _activeDefine = _listsToDefine[0];
            _listsToDefine.RemoveAt( 0 );
            // The handler is attached just before the read and detached by the callback, so each
            // list is tied to this chain only while its own read runs.
            _activeDefine.ReadSchemaCompleted += _readListSchemaCompletedHandler;
            return _activeDefine.ReadSchema();
        }
        #endregion

        #region Private/Deserialize
        private void parseGetListCollectionResultToConnectors( XmlNode resultNode ) {
            Utilities.Logger.EnteringMethod();
            // Each child of the result becomes a List owned by this Site through Container; no
            // filtering is applied here.
            foreach ( XmlNode node in resultNode ) {
                List list = new List( mActivityReporter, mLoginType, mUri, node );
                list.Container = this;
                mLists.Add( list );
            }
            Utilities.Logger.ExitingMethod();
        }

        private void parseGetAllUserCollectionFromWeb( XmlNode resultNode ) {
            Utilities.Logger.EnteringMethod();

            // The users sit under the first child of the result. A reply with no child makes
            // FirstChild null and the loop throws, which the callback records as a failure.
            XmlNode usersNode = resultNode.FirstChild;

            foreach ( XmlNode node in usersNode ) {
                Member member = new Member( mActivityReporter, this, node );
                // Entries whose Member constructor reports failure are skipped rather than failing
                // the whole read.
                if ( member.Success ) {
                    mMembers.Add( member );
                }
            }

            Utilities.Logger.ExitingMethod();
        }

        private void parseGetGroupCollectionFromWeb( XmlNode resultNode ) {
            Utilities.Logger.EnteringMethod();

            // Groups sit under the first child of the result, and entries whose Group constructor
            // reports failure are skipped.
            XmlNode groupsNode = resultNode.FirstChild;

            foreach ( XmlNode node in groupsNode ) {
                Group group = new Group( mActivityReporter, this, node );
                if ( group.Success ) {
                    mGroups.Add( group );
                }
            }

            Utilities.Logger.ExitingMethod();
        }

        private void parseGetWebCollection( XmlNode resultNode ) {
            // Nodes without the URL attribute are skipped. A value that is not an absolute URI
            // makes new Uri throw, which ends the loop; the sites parsed so far are kept and the
            // callback records the failure.
            foreach ( XmlNode node in resultNode ) {
                XmlAttribute attrUrl = node.Attributes[cUrl];
                if ( attrUrl != null ) {
                    Uri url = new Uri( attrUrl.Value );
                    Site subSite = new Site( mActivityReporter, url, node );
                    subSite.Container = this;
                    mSubSites.Add( subSite );

                    if ( GetSubSiteCompleted != null ) {
                        // Raised for each site as it is parsed, before the callback attaches the
                        // recursion handlers; ancestors subscribed to this Site forward it upward.
                        GetSubSiteCompleted( subSite );
                    }
                }
            }
        }
        #endregion

        #region Private/Callbacks
        private void callback_GetListCollectionCompleted( object sender, DraraVan.WSSLists.GetListCollectionCompletedEventArgs e ) {
            try {
                // Cleared inside the callback so a new result replaces the old one instead of
                // being appended.
                mLists.Clear();
                parseGetListCollectionResultToConnectors( e.Result );
                // The timestamp is only updated when parsing finished without throwing.
                _lastGetDateTime = System.DateTime.Now;
            }
            catch ( Exception ex ) {
                // Reading e.Result throws a TargetInvocationException when the call failed, with
                // the real error as InnerException, so web errors are looked for there.
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            // Raised on success and failure alike. Message becomes done only afterwards, and only
            // when no failure was recorded.
            if ( GetListsCompleted != null ) {
                GetListsCompleted( this );
            }

            if ( mSuccess ) {
                Message = cDone;
            }
        }


        private void callback_loginNTLM_GetListCollectionCompleted( object sender, DraraVan.WSSLists.GetListCollectionCompletedEventArgs e ) {
            System.ComponentModel.AsyncOperation op = null;

            try {
                // ResolveUserState turns the Authorization sent as user state back into the
                // operation. Reading e.Result throws if the probe failed, which moves control to
                // the catch below.
                op = ResolveUserState( e.UserState );
                XmlNode resultNode = e.Result;

                Connectors.UserStates.Authorization auth = getAuthorization( op );
                if ( auth != null ) {
                    // The credentials that worked are registered for mUri before the operation is
                    // removed.
                    createTemporaryCredentials( mUri, auth.Username, auth.Password, auth.Domain );
                }

                RemoveAsyncOperation( op );

                // Success fixes the login type as Windows authentication and clears the queue so
                // forms login is not tried.
                mLoginType = LoginTypes.WindowsAuthentication;
                mIsLoggedIn = true;
                mIsAuthorized = true;
                mSuccess = true;
                mLoginQueue.Clear();

                if ( TestConnectionCompleted != null ) {
                    TestConnectionCompleted( this );
                }

                return;
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    // Only a 401 keeps the queue intact, so forms login gets its turn with the
                    // same operation. A 407 or any other error clears the queue, and the test ends
                    // below.
                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                        mHttpStatusCode = HttpStatusCode.Unauthorized;
                    }
                    else if ( IsProxyNotAuthorizedException( ex.InnerException as WebException ) ) {
                        // Resetting the static flag makes the next internalTestConnection ask for
                        // proxy credentials again.
                        sIsProxyAuthorized = false;
                        mHttpStatusCode = HttpStatusCode.ProxyAuthenticationRequired;

                        mLoginQueue.Clear();
                    }
                    else {
                        mLoginQueue.Clear();
                        mHttpStatusCode = GetHttpStatusCode( ex.InnerException as WebException );
                    }
                }
                else {
                    mLoginQueue.Clear();
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            // After a 401 the queued forms login runs now; otherwise the test is over and the
            // failure is reported.
            if ( mLoginQueue.Count > 0 ) {
                mLoginQueue.Dequeue().Invoke( this );
            }
            else {
                if ( TestConnectionCompleted != null ) {
                    TestConnectionCompleted( this );
                }
            }
        }


        private void callback_loginSPForm_Completed( object sender, DraraVan.WSSAuthentication.LoginCompletedEventArgs e ) {
            System.ComponentModel.AsyncOperation op = null;

            try {
                op = ResolveUserState( e.UserState );
                // Reading e.Result throws when the service call itself failed, sending control to
                // the catch with the error as InnerException.
                string CookieName = e.Result.CookieName;
                // A result without a cookie name means the server rejected the credentials.
                // For a login of TestConnection, internalTestConnection then counts the attempt
                // and, from the second attempt on, prompts the user or stops at MaxAttempts.
                if ( CookieName == null ) {
                    mSuccess = false;
                    mIsAuthorized = false;

                    // Login's own credentials have no Authorization to try again with: the call
                    // ends here, unauthorized. Otherwise the operation is not removed, because
                    // internalTestConnection still needs its Authorization.
                    if ( getAuthorization( op ) == null ) {
                        RemoveAsyncOperation( op );
                        Message = "The server refused the login: " + e.Result.ErrorCode;
                        if ( TestConnectionCompleted != null ) {
                            TestConnectionCompleted( this );
                        }
                        return;
                    }
                    internalTestConnection( op );
                    return;
                }

                // Only successful logins reach here; the operation is released because no further
                // round needs its Authorization.
                RemoveAsyncOperation( op );

                mIsLoggedIn = true;
                mIsAuthorized = true;
                mSuccess = true;

                // The cookie container is registered under mUri here, before the finally block
                // disposes mAuthentication and sets it to null.
                BaseConnector.AddCookieContainer( mUri, mAuthentication.CookieContainer );
                mLoginType = LoginTypes.SharePointForms;

                if ( TestConnectionCompleted != null ) {
                    TestConnectionCompleted( this );
                }
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    // A 401 from the service loops back into internalTestConnection, which prompts
                    // and retries until MaxAttempts. A 407 first clears the static proxy flag, so
                    // that retry begins with the proxy prompt.
                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                        internalTestConnection( op );
                        return;
                    }
                    else if ( IsProxyNotAuthorizedException( ex.InnerException as WebException ) ) {
                        sIsProxyAuthorized = false;
                        internalTestConnection( op );
                        return;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }
            finally {
                // Runs even on the returns above, after any nested internalTestConnection call has
                // come back.
                if ( mAuthentication != null ) {
                    mAuthentication.Dispose();
                    mAuthentication = null;
                }
            }

            if ( TestConnectionCompleted != null ) {
                TestConnectionCompleted( this );
            }
        }


        /// <summary>
        /// The handler is detached from the finished list before the next one starts, and the
        /// finished list is reported first.
        /// </summary>
        private void callback_ReadListSchemaCompleted( object sender ) {
            Connectors.List list = sender as Connectors.List;
            list.ReadSchemaCompleted -= _readListSchemaCompletedHandler;
            if ( ReadSchemaCompleted != null ) {
                ReadSchemaCompleted( list );
            }

            // Lists are read strictly one after another. When none remain, the whole batch is
            // reported with this Site as sender.
            if ( _listsToDefine.Count > 0 ) {
                _activeDefine = _listsToDefine[0];
                _listsToDefine.RemoveAt( 0 );
                _activeDefine.ReadSchemaCompleted += _readListSchemaCompletedHandler;
                _activeDefine.ReadSchema();
            }
            else {
                if ( ReadSchemasCompleted != null ) {
                    ReadSchemasCompleted( this );
                }
            }
        }


        private void callback_GetWebCompleted( object sender, DraraVan.WSSWebs.GetWebCompletedEventArgs e ) {
            try {
                // Title and description are copied from the attributes of the returned web element
                // when present; missing attributes leave the previous values.
                XmlNode resultNode = e.Result;
                XmlAttributeCollection atts = resultNode.Attributes;

                XmlNode attTitle = atts.GetNamedItem( cTitle );
                if ( attTitle != null ) {
                    mDisplayName = attTitle.Value;
                }

                XmlNode attDescription = atts.GetNamedItem( cDescription );
                if ( attDescription != null ) {
                    mDescription = attDescription.Value;
                }
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            if ( GetInformationCompleted != null ) {
                GetInformationCompleted( this );
            }

            if ( mSuccess ) {
                Message = cDone;
            }
        }


        private void callback_GetUserLoginFromEmailCompleted( object sender, DraraVan.WSSUserGroup.GetUserLoginFromEmailCompletedEventArgs e ) {
            try {
                XmlNode resultNode = e.Result;
                // The reply is only written to standard output, and GetMembersCompleted is raised
                // afterwards whatever the outcome.
                System.Console.WriteLine( resultNode.OuterXml );
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            if ( GetMembersCompleted != null ) {
                GetMembersCompleted( this );
            }

            if ( mSuccess ) {
                Message = cDone;
            }
        }


        private void callback_GetAllUserCollectionFromWebCompleted( object sender, DraraVan.WSSUserGroup.GetAllUserCollectionFromWebCompletedEventArgs e ) {
            try {
                // Members are appended to mMembers, which the requesting method cleared before
                // sending.
                parseGetAllUserCollectionFromWeb( e.Result );
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            if ( GetMembersCompleted != null ) {
                GetMembersCompleted( this );
            }

            if ( mSuccess ) {
                Message = cDone;
            }
        }


        private void callback_GetGroupCollectionFromWebCompleted( object sender, DraraVan.WSSUserGroup.GetGroupCollectionFromWebCompletedEventArgs e ) {
            try {
                // Groups are appended to mGroups, which the requesting method cleared before
                // sending.
                parseGetGroupCollectionFromWeb( e.Result );
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            if ( GetGroupsCompleted != null ) {
                GetGroupsCompleted( this );
            }

            if ( mSuccess ) {
                Message = cDone;
            }
        }


        /// <summary>
        /// Receives GetSubSiteCompleted from a child, with the site the child just found as sender.
        /// Forwarding it to this Site's listeners is how discoveries at any depth reach the root.
        /// </summary>
        private void callback_GetSubSiteCompleted( object sender ) {
            Site site = sender as Site;

            if ( GetSubSiteCompleted != null ) {
                GetSubSiteCompleted( site );
            }

            // The board holds the direct children being walked, so a grandchild's address finds no
            // entry and the count stays the same.
            if ( mSubSiteBoard.ContainsKey( site.Uri.ToString() ) ) {
                mSubSiteBoard.Remove( site.Uri.ToString() );
            }

            // Once no child is running, handlers are detached from every child and this Site
            // reports its own completion.
            if ( mSubSiteBoard.Count == 0 ) {
                // remove callback handlers
                foreach ( Site s in mSubSites ) {
                    s.GetSubSiteCompleted -= _getSubSiteCompletedHandler;
                    s.GetSubSitesCompleted -= _getSubSitesCompletedHandler;
                }

                if ( GetSubSitesCompleted != null ) {
                    GetSubSitesCompleted( this );
                }

                if ( mSuccess ) {
                    Message = cDone;
                }
            }
        }


        /// <summary>
        /// Receives a child's GetSubSitesCompleted, meaning that child's whole subtree is done, so
        /// the child leaves the board.
        /// </summary>
        private void callback_GetSubSitesCompleted( object sender ) {
            Site site = sender as Site;

            if ( mSubSiteBoard.ContainsKey( site.Uri.ToString() ) ) {
                mSubSiteBoard.Remove( site.Uri.ToString() );
            }

            // The last child to finish triggers this Site's completion, which its own parent
            // receives through the same handler, so completion travels up one level at a time.
            if ( mSubSiteBoard.Count == 0 ) {
                // remove callback handlers
                foreach ( Site s in mSubSites ) {
                    s.GetSubSiteCompleted -= _getSubSiteCompletedHandler;
                    s.GetSubSitesCompleted -= _getSubSitesCompletedHandler;
                }

                if ( GetSubSitesCompleted != null ) {
                    GetSubSitesCompleted( this );
                }

                if ( mSuccess ) {
                    Message = cDone;
                }
            }
        }


        private void callback_GetWebCollectionCompleted( object sender, DraraVan.WSSWebs.GetWebCollectionCompletedEventArgs e ) {
            try {
                parseGetWebCollection( e.Result );
            }
            catch ( Exception ex ) {
                mSuccess = false;
                if ( ex.InnerException is WebException ) {
                    Message = ex.InnerException.Message;
                    Utilities.Logger.LogException( ex.InnerException );

                    if ( IsNotAuthorizedException( ex.InnerException as WebException ) ) {
                        mIsAuthorized = false;
                    }
                }
                else {
                    Message = ex.Message;
                    Utilities.Logger.LogException( ex );
                }
            }

            if ( mGetSubSitesIsRecursive ) {
                // A recursive walk of a site without children finishes at once.
                if ( mSubSites.Count == 0 ) {
                    if ( GetSubSitesCompleted != null ) {
                        GetSubSitesCompleted( this );
                    }

                    if ( mSuccess ) {
                        Message = cDone;
                    }

                    return;
                }
                else {
                    bool started = false;
                    foreach ( Site site in mSubSites ) {
                        // Each child is added to the board before its walk starts, so its
                        // completion finds the entry. Keys are Uri strings, and Dictionary.Add
                        // throws ArgumentException if two children share one.
                        mSubSiteBoard.Add( site.Uri.ToString(), site );

                        site.GetSubSiteCompleted += _getSubSiteCompletedHandler;
                        site.GetSubSitesCompleted += _getSubSitesCompletedHandler;

                        // The depth passed down is one less, except that values below 1 become -1.
                        // With limit 3, children get 2 and grandchildren 1; with -1 every level
                        // passes -1, so the walk has no bound. A child that returns false, such as
                        // one given 0, leaves the board at once because it will never report.
                        if ( !site.GetSubSites( mGetSubSitesIsRecursive, (mGetSubSitesRecursiveLimit < 1 ? -1 : mGetSubSitesRecursiveLimit - 1) ) ) {
                            mSubSiteBoard.Remove( site.Uri.ToString() );
                        }
                        else {
                            started = true;
                        }
                    }

                    // When no child started, none reports back, so completion is raised here.
                    if ( !started ) {
                        callback_GetSubSitesCompleted( this );
                    }
                }
            }
            else {
                // Non-recursive walks report as soon as the direct children are parsed.
                if ( GetSubSitesCompleted != null ) {
                    GetSubSitesCompleted( this );
                }

                if ( mSuccess ) {
                    Message = cDone;
                }
            }
        }

        /// <summary>
        /// Handles a child's completion by removing it from the board under a lock and forwarding
        /// the child as sender of GetSubSitesCompleted. Once the board is empty, the event is
        /// raised again with this Site.
        /// </summary>
        private void callback_RecursiveGetSubSitesCompleted( object sender ) {
            Site site = sender as Site;

            if ( site != null ) {
                lock ( mSubSiteBoard ) {
                    if ( mSubSiteBoard.ContainsKey( site.Uri.ToString() ) ) {
                        mSubSiteBoard.Remove( site.Uri.ToString() );
                    }
                }

                if ( GetSubSitesCompleted != null ) {
                    GetSubSitesCompleted( site );
                }
            }
            
            if ( mSubSiteBoard.Count == 0 && GetSubSitesCompleted != null ) {
                GetSubSitesCompleted( this );
            }
        }
        #endregion
    }
}
