// Web-service client proxy for the server's Lists service (_vti_bin), in the form wsdl.exe generates; only the operations DraraVan calls.
namespace DraraVan.WSSLists {

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ListsSoap", Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public partial class Lists : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Holds one completion delegate per operation. Each is created on the first call to its
        /// Async method and reused by later calls on the same proxy, and each routes a finished
        /// request to the matching On...OperationCompleted method.
        /// </summary>
        private System.Threading.SendOrPostCallback GetListCollectionOperationCompleted;
        private System.Threading.SendOrPostCallback GetListOperationCompleted;
        private System.Threading.SendOrPostCallback GetListItemsOperationCompleted;
        private System.Threading.SendOrPostCallback UpdateListItemsOperationCompleted;

        /// <remarks/>
        public Lists() {
        }

        /// <remarks/>
        public event GetListCollectionCompletedEventHandler GetListCollectionCompleted;

        /// <remarks/>
        public event GetListCompletedEventHandler GetListCompleted;

        /// <remarks/>
        public event GetListItemsCompletedEventHandler GetListItemsCompleted;

        /// <remarks/>
        public event UpdateListItemsCompletedEventHandler UpdateListItemsCompleted;

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetListCollection", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetListCollection() {
            // GetListCollection takes no parameters, so an empty array is sent. Like every
            // synchronous call here, it blocks until the reply arrives and throws on a SOAP fault
            // or a transport error.
            object[] results = this.Invoke("GetListCollection", new object[0]);
            // The first response value is the whole reply, cast to XmlNode.
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetListCollectionAsync(object userState) {
            // Built once per proxy instance; the same delegate then serves every later
            // GetListCollectionAsync call.
            if ((this.GetListCollectionOperationCompleted == null)) {
                this.GetListCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetListCollectionOperationCompleted);
            }
            // Returns without waiting. The finished call comes back through
            // OnGetListCollectionOperationCompleted, with userState handed back in the event args
            // so overlapping calls can be told apart.
            this.InvokeAsync("GetListCollection", new object[0], this.GetListCollectionOperationCompleted, userState);
        }

        /// <summary>
        /// Runs once per finished async request, whether it succeeded, failed or was cancelled.
        /// With no GetListCollectionCompleted subscriber the reply is dropped.
        /// </summary>
        private void OnGetListCollectionOperationCompleted(object arg) {
            if ((this.GetListCollectionCompleted != null)) {
                // The base class passes its completion data as object, so it is cast back before
                // its parts are unpacked.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results, Error and Cancelled are passed on as they are; a failure is not thrown
                // here but when a handler reads Result.
                this.GetListCollectionCompleted(this, new GetListCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetList", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetList(string listName) {
            // listName is the one value sent. The array order must match GetList's parameter
            // order, because Invoke maps the values to request elements by position.
            object[] results = this.Invoke("GetList", new object[] {
                        listName});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetListAsync(string listName, object userState) {
            // Uses the same lazy set-up as GetListCollectionAsync.
            if ((this.GetListOperationCompleted == null)) {
                this.GetListOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetListOperationCompleted);
            }
            // InvokeAsync finds the synchronous GetList method by this name and uses its SOAP
            // attributes. GetListAsync therefore depends on GetList keeping both its name and its
            // parameter list.
            this.InvokeAsync("GetList", new object[] {
                            listName}, this.GetListOperationCompleted, userState);
        }

        private void OnGetListOperationCompleted(object arg) {
            if ((this.GetListCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // A failed GetListAsync is reported through the args' Error rather than as an
                // exception, unlike GetList.
                this.GetListCompleted(this, new GetListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetListItems", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetListItems(string listName, string viewName, System.Xml.XmlNode query, System.Xml.XmlNode viewFields, string rowLimit, System.Xml.XmlNode queryOptions, string webID) {
            // The seven values go in the declared order. query, viewFields and queryOptions are
            // serialized as XML, so string markup such as View.Query or View.Fields must first be
            // loaded into XmlNode objects.
            object[] results = this.Invoke("GetListItems", new object[] {
                        listName,
                        viewName,
                        query,
                        viewFields,
                        rowLimit,
                        queryOptions,
                        webID});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void GetListItemsAsync(string listName, string viewName, System.Xml.XmlNode query, System.Xml.XmlNode viewFields, string rowLimit, System.Xml.XmlNode queryOptions, string webID, object userState) {
            if ((this.GetListItemsOperationCompleted == null)) {
                this.GetListItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetListItemsOperationCompleted);
            }
            // Takes the same values in the same order as GetListItems, with userState added at the
            // end for the completion event. The lookup by name ties this call to the synchronous
            // method's attributes.
            this.InvokeAsync("GetListItems", new object[] {
                            listName,
                            viewName,
                            query,
                            viewFields,
                            rowLimit,
                            queryOptions,
                            webID}, this.GetListItemsOperationCompleted, userState);
        }

        private void OnGetListItemsOperationCompleted(object arg) {
            if ((this.GetListItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The typed args keep the raw results; reading their Result throws if the request
                // failed.
                this.GetListItemsCompleted(this, new GetListItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/UpdateListItems", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode UpdateListItems(string listName, System.Xml.XmlNode updates) {
            // updates carries the batch of changes as one XML node; date values in it are expected
            // in the form SharePoint.ToDateFormat produces.
            object[] results = this.Invoke("UpdateListItems", new object[] {
                        listName,
                        updates});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public void UpdateListItemsAsync(string listName, System.Xml.XmlNode updates, object userState) {
            if ((this.UpdateListItemsOperationCompleted == null)) {
                this.UpdateListItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateListItemsOperationCompleted);
            }
            // The reply arrives through OnUpdateListItemsOperationCompleted. The caller learns
            // whether the changes were applied only when a handler reads Result.
            this.InvokeAsync("UpdateListItems", new object[] {
                            listName,
                            updates}, this.UpdateListItemsOperationCompleted, userState);
        }

        private void OnUpdateListItemsOperationCompleted(object arg) {
            // Without an UpdateListItemsCompleted subscriber, a failure of the async update goes
            // unreported.
            if ((this.UpdateListItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateListItemsCompleted(this, new UpdateListItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <remarks/>
    public delegate void GetListCollectionCompletedEventHandler(object sender, GetListCollectionCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetListCollectionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Holds the raw SOAP response values; only element 0, the reply node, is used.
        /// </summary>
        private object[] results;

        /// <summary>
        /// Internal, so only the proxy creates these args. exception, cancelled and userState go to
        /// AsyncCompletedEventArgs, which guards Result below.
        /// </summary>
        internal GetListCollectionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Throws the call's error wrapped in a TargetInvocationException, or an
                // InvalidOperationException when the call was cancelled. A handler must catch
                // these rather than test Result for null.
                this.RaiseExceptionIfNecessary();
                // Only reached when the call succeeded; the cast assumes the reply's first value
                // is a node.
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetListCompletedEventHandler(object sender, GetListCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetListCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Has the same shape as the other args classes: the raw results, with Result guarded by
        /// RaiseExceptionIfNecessary.
        /// </summary>
        private object[] results;

        internal GetListCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Reading Result on a failed or cancelled GetListAsync throws here instead of
                // returning null.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void GetListItemsCompletedEventHandler(object sender, GetListItemsCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetListItemsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Holds the raw response values of GetListItems; element 0 is the reply node.
        /// </summary>
        private object[] results;

        internal GetListItemsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // Stops a handler from using a reply from a failed or cancelled request.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    public delegate void UpdateListItemsCompletedEventHandler(object sender, UpdateListItemsCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class UpdateListItemsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Holds the raw response values of UpdateListItems; element 0 is the reply node.
        /// </summary>
        private object[] results;

        internal UpdateListItemsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                // A failed update surfaces here, when a handler reads Result, not when the event
                // is raised.
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }
}
