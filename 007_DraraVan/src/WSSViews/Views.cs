// Web-service client proxy for the server's Views service (_vti_bin), in the form wsdl.exe generates; only the operations DraraVan calls.
namespace DraraVan.WSSViews {

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ViewsSoap", Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public partial class Views : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// One completion delegate per asynchronous operation, created on the first Async call of
        /// that operation and reused afterwards.
        /// </summary>
        private System.Threading.SendOrPostCallback GetViewCollectionOperationCompleted;
        private System.Threading.SendOrPostCallback GetViewOperationCompleted;

        /// <remarks/>
        public Views() {
        }

        /// <remarks/>
        public event GetViewCollectionCompletedEventHandler GetViewCollectionCompleted;

        /// <remarks/>
        public event GetViewCompletedEventHandler GetViewCompleted;

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetViewCollection", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetViewCollection(string listName) {
            // Invoke matches the array to the method's parameters in order; listName is the only
            // argument and becomes the request's single child element.
            object[] results = this.Invoke("GetViewCollection", new object[] {
                        listName});
            // The node is handed back as received. A server fault arrives instead as a
            // SoapException thrown by Invoke.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetViewCollectionAsync(string listName, object userState) {
            // The null check keeps one delegate per instance for every GetViewCollection call.
            if ((this.GetViewCollectionOperationCompleted == null)) {
                this.GetViewCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetViewCollectionOperationCompleted);
            }
            // Returns immediately; the outcome is delivered later through
            // OnGetViewCollectionOperationCompleted together with the caller's userState.
            this.InvokeAsync("GetViewCollection", new object[] {
                            listName}, this.GetViewCollectionOperationCompleted, userState);
        }

        private void OnGetViewCollectionOperationCompleted(object arg) {
            // With no handler attached, the completion, even a failed one, is dropped.
            if ((this.GetViewCollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetViewCollectionCompleted(this, new GetViewCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetView", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetView(string listName, string viewName) {
            // Order matters here: listName must come before viewName, because the array is matched
            // by position to GetView's parameters.
            object[] results = this.Invoke("GetView", new object[] {
                        listName,
                        viewName});
            // Element 0 is the operation's only return value.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetViewAsync(string listName, string viewName, object userState) {
            if ((this.GetViewOperationCompleted == null)) {
                this.GetViewOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetViewOperationCompleted);
            }
            // Same two arguments in the same order as the synchronous GetView, plus userState,
            // which comes back unchanged in the event.
            this.InvokeAsync("GetView", new object[] {
                            listName,
                            viewName}, this.GetViewOperationCompleted, userState);
        }

        /// <summary>
        /// Converts the generic completion data into GetViewCompletedEventArgs and raises
        /// GetViewCompleted.
        /// </summary>
        private void OnGetViewOperationCompleted(object arg) {
            if ((this.GetViewCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The sender passed to handlers is this proxy, so one handler can serve several
                // proxies and tell them apart.
                this.GetViewCompleted(this, new GetViewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <remarks/>
    public delegate void GetViewCollectionCompletedEventHandler(object sender, GetViewCollectionCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetViewCollectionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Results of the finished call, left unread until Result is accessed.
        /// </summary>
        private object[] results;

        /// <summary>
        /// Internal constructor, so only code in this assembly builds these arguments.
        /// </summary>
        internal GetViewCollectionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Before results is touched, throws the call's error wrapped in a
                // TargetInvocationException, or an InvalidOperationException after cancellation.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetViewCompletedEventHandler(object sender, GetViewCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetViewCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results;

        internal GetViewCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // As in GetViewCollectionCompletedEventArgs, a handler that reads Result after a
                // failure gets the exception, not a value.
                this.RaiseExceptionIfNecessary();
                // The cast yields null if the service returned no node.
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }
}
