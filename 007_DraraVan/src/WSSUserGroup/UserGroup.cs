// Web-service client proxy for the server's UserGroup service (_vti_bin), in the form wsdl.exe generates; only the operations DraraVan calls.
namespace DraraVan.WSSUserGroup {

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="UserGroupSoap", Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public partial class UserGroup : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Completion callbacks, one per asynchronous operation. Each stays null until its Async
        /// method first runs, and the same delegate then serves every later call on this proxy
        /// instance.
        /// </summary>
        private System.Threading.SendOrPostCallback GetUserLoginFromEmailOperationCompleted;
        private System.Threading.SendOrPostCallback GetAllUserCollectionFromWebOperationCompleted;
        /// <summary>
        /// Like the two fields above, this delegate is bound to an instance method, so completions
        /// come back to this proxy, which raises the matching public event.
        /// </summary>
        private System.Threading.SendOrPostCallback GetGroupCollectionFromWebOperationCompleted;

        /// <remarks/>
        public UserGroup() {
        }

        /// <remarks/>
        public event GetUserLoginFromEmailCompletedEventHandler GetUserLoginFromEmailCompleted;

        /// <remarks/>
        public event GetAllUserCollectionFromWebCompletedEventHandler GetAllUserCollectionFromWebCompleted;

        /// <remarks/>
        public event GetGroupCollectionFromWebCompletedEventHandler GetGroupCollectionFromWebCompleted;

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetUserLoginFromEmail", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetUserLoginFromEmail(System.Xml.XmlNode emailXml) {
            // Invoke sends the request and blocks for the reply. The action and namespaces come
            // from the attribute above, and the array lists arguments in the method's parameter
            // order, here only emailXml, which becomes the content of the wrapped request element.
            object[] results = this.Invoke("GetUserLoginFromEmail", new object[] {
                        emailXml});
            // In wrapped literal style the reply's payload comes back as element 0. A SOAP fault
            // from the server is thrown by Invoke as a SoapException, so this cast runs only on a
            // successful reply.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetUserLoginFromEmailAsync(System.Xml.XmlNode emailXml, object userState) {
            // The null check creates the delegate once per instance instead of allocating a new
            // one on each call.
            if ((this.GetUserLoginFromEmailOperationCompleted == null)) {
                this.GetUserLoginFromEmailOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetUserLoginFromEmailOperationCompleted);
            }
            // InvokeAsync returns at once. When the call ends, the callback receives an
            // InvokeCompletedEventArgs holding results, error, cancelled flag and userState, and
            // userState is how a caller tells overlapping requests apart.
            this.InvokeAsync("GetUserLoginFromEmail", new object[] {
                            emailXml}, this.GetUserLoginFromEmailOperationCompleted, userState);
        }

        /// <summary>
        /// Runs once per asynchronous GetUserLoginFromEmail call, on success, failure or
        /// cancellation alike, and converts the generic completion arguments into the typed ones
        /// subscribers expect.
        /// </summary>
        private void OnGetUserLoginFromEmailOperationCompleted(object arg) {
            // Without a subscriber the outcome, errors included, is discarded silently.
            if ((this.GetUserLoginFromEmailCompleted != null)) {
                // The cast holds because InvokeAsync hands its callback an
                // InvokeCompletedEventArgs.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results is passed on unchecked; the error check happens later, when a handler
                // reads Result.
                this.GetUserLoginFromEmailCompleted(this, new GetUserLoginFromEmailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetAllUserCollectionFromWeb", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetAllUserCollectionFromWeb() {
            // The empty array sends a wrapped request element with no children, since this
            // operation declares no parameters.
            object[] results = this.Invoke("GetAllUserCollectionFromWeb", new object[0]);
            // The node is returned as received; turning it into users is left to the caller.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetAllUserCollectionFromWebAsync(object userState) {
            if ((this.GetAllUserCollectionFromWebOperationCompleted == null)) {
                // Same lazy pattern as for GetUserLoginFromEmail: the delegate is created on first
                // use and reused.
                this.GetAllUserCollectionFromWebOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllUserCollectionFromWebOperationCompleted);
            }
            // userState is handed back unchanged as the completion event's UserState.
            this.InvokeAsync("GetAllUserCollectionFromWeb", new object[0], this.GetAllUserCollectionFromWebOperationCompleted, userState);
        }

        private void OnGetAllUserCollectionFromWebOperationCompleted(object arg) {
            // Same rule as the other handlers: with no subscriber, the result and any error are
            // lost.
            if ((this.GetAllUserCollectionFromWebCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllUserCollectionFromWebCompleted(this, new GetAllUserCollectionFromWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetGroupCollectionFromWeb", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetGroupCollectionFromWeb() {
            // Like GetAllUserCollectionFromWeb this sends an empty wrapped request; only the
            // action and element name differ.
            object[] results = this.Invoke("GetGroupCollectionFromWeb", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetGroupCollectionFromWebAsync(object userState) {
            if ((this.GetGroupCollectionFromWebOperationCompleted == null)) {
                this.GetGroupCollectionFromWebOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetGroupCollectionFromWebOperationCompleted);
            }
            // Calls issued on one instance share this single callback, yet each completion still
            // carries its own userState.
            this.InvokeAsync("GetGroupCollectionFromWeb", new object[0], this.GetGroupCollectionFromWebOperationCompleted, userState);
        }

        private void OnGetGroupCollectionFromWebOperationCompleted(object arg) {
            if ((this.GetGroupCollectionFromWebCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetGroupCollectionFromWebCompleted(this, new GetGroupCollectionFromWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <remarks/>
    public delegate void GetUserLoginFromEmailCompletedEventHandler(object sender, GetUserLoginFromEmailCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetUserLoginFromEmailCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Raw results array from the completed call, kept unread until Result is accessed.
        /// </summary>
        private object[] results;

        /// <summary>
        /// Internal, so only code in this assembly, such as the proxy's completion handler, creates
        /// these arguments.
        /// </summary>
        internal GetUserLoginFromEmailCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Throws a TargetInvocationException wrapping Error if the call failed, or an
                // InvalidOperationException if it was cancelled, so results is indexed only after
                // a successful call.
                this.RaiseExceptionIfNecessary();
                // Element 0 is the single XmlNode return value, as in the synchronous
                // GetUserLoginFromEmail.
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetAllUserCollectionFromWebCompletedEventHandler(object sender, GetAllUserCollectionFromWebCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetAllUserCollectionFromWebCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Same layout as the GetUserLoginFromEmail arguments: results stay raw until Result is
        /// read.
        /// </summary>
        private object[] results;

        internal GetAllUserCollectionFromWebCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // The error check comes before the index, so a handler that reads Result after a
                // failure gets the call's exception rather than a meaningless value.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetGroupCollectionFromWebCompletedEventHandler(object sender, GetGroupCollectionFromWebCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetGroupCollectionFromWebCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results;

        internal GetGroupCollectionFromWebCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Reading Result in a handler without first checking Error or Cancelled is how a
                // failed group request reaches the caller as an exception.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }
}
