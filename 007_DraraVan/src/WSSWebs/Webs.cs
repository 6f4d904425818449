// Web-service client proxy for the server's Webs service (_vti_bin), in the form wsdl.exe generates; only the operations DraraVan calls.
namespace DraraVan.WSSWebs {

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="WebsSoap", Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public partial class Webs : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Completion delegates for GetWeb and GetWebCollection, each created on first asynchronous
        /// use and then reused by this instance.
        /// </summary>
        private System.Threading.SendOrPostCallback GetWebOperationCompleted;
        private System.Threading.SendOrPostCallback GetWebCollectionOperationCompleted;

        /// <remarks/>
        public Webs() {
        }

        /// <remarks/>
        public event GetWebCompletedEventHandler GetWebCompleted;

        /// <remarks/>
        public event GetWebCollectionCompletedEventHandler GetWebCollectionCompleted;

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetWeb", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetWeb(string webUrl) {
            // Sends webUrl as the only child of the wrapped request and blocks until the reply or
            // a fault arrives.
            object[] results = this.Invoke("GetWeb", new object[] {
                        webUrl});
            // Element 0 of the results is the operation's return node; it is not parsed here.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetWebAsync(string webUrl, object userState) {
            // The null check makes the delegate a one-time allocation per proxy instance.
            if ((this.GetWebOperationCompleted == null)) {
                this.GetWebOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetWebOperationCompleted);
            }
            // Returns at once. The reply is reported through OnGetWebOperationCompleted with the
            // given userState, so concurrent requests can be told apart by it.
            this.InvokeAsync("GetWeb", new object[] {
                            webUrl}, this.GetWebOperationCompleted, userState);
        }

        private void OnGetWebOperationCompleted(object arg) {
            // With no subscriber, the completion, including any error, goes unreported.
            if ((this.GetWebCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Error and Cancelled are passed through; nothing is checked until a handler reads
                // Result.
                this.GetWebCompleted(this, new GetWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetWebCollection", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetWebCollection() {
            // The operation has no parameters, so the empty array produces a wrapped request
            // element without children.
            object[] results = this.Invoke("GetWebCollection", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetWebCollectionAsync(object userState) {
            // Same lazy creation as for GetWeb.
            if ((this.GetWebCollectionOperationCompleted == null)) {
                this.GetWebCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetWebCollectionOperationCompleted);
            }
            // The empty argument array mirrors the synchronous GetWebCollection.
            this.InvokeAsync("GetWebCollection", new object[0], this.GetWebCollectionOperationCompleted, userState);
        }

        private void OnGetWebCollectionOperationCompleted(object arg) {
            if ((this.GetWebCollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Each completion builds fresh event arguments around that call's own results
                // array.
                this.GetWebCollectionCompleted(this, new GetWebCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <remarks/>
    public delegate void GetWebCompletedEventHandler(object sender, GetWebCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetWebCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Raw results of one completed GetWeb call.
        /// </summary>
        private object[] results;

        /// <summary>
        /// Internal, so instances come only from code inside this assembly.
        /// </summary>
        internal GetWebCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Throws before indexing if the call failed (TargetInvocationException wrapping
                // Error) or was cancelled (InvalidOperationException).
                this.RaiseExceptionIfNecessary();
                // The cast returns null when the service sent no node.
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetWebCollectionCompletedEventHandler(object sender, GetWebCollectionCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetWebCollectionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Same layout as GetWebCompletedEventArgs.
        /// </summary>
        private object[] results;

        internal GetWebCollectionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // The same error check guards this property, so reading Result is how a handler
                // learns that GetWebCollection failed.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }
}
