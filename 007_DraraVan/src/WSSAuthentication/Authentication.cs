// Web-service client proxy for the server's Authentication service (_vti_bin), in the form wsdl.exe generates; only the operations DraraVan calls.
namespace DraraVan.WSSAuthentication {

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="AuthenticationSoap", Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public partial class Authentication : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Created on the first LoginAsync call and reused afterwards, so each finished login is
        /// routed through OnLoginOperationCompleted.
        /// </summary>
        private System.Threading.SendOrPostCallback LoginOperationCompleted;

        /// <remarks/>
        public Authentication() {
            // The forms-login cookie is read from here after Login and handed to the other services.
            this.CookieContainer = new System.Net.CookieContainer();
        }

        /// <remarks/>
        public event LoginCompletedEventHandler LoginCompleted;

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/Login", RequestNamespace="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace="http://schemas.microsoft.com/sharepoint/soap/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LoginResult Login(string username, string password) {
            // Sends a synchronous SOAP Login request with the two values in this order; the base
            // class throws on a SOAP fault or a transport error.
            object[] results = this.Invoke("Login", new object[] {
                        username,
                        password});
            // Only the first response value is read, as the LoginResult.
            return ((LoginResult)(results[0]));
        }

        /// <remarks/>
        public void LoginAsync(string username, string password, object userState) {
            // The delegate is built once per proxy instance, and every later LoginAsync call
            // reuses it.
            if ((this.LoginOperationCompleted == null)) {
                this.LoginOperationCompleted = new System.Threading.SendOrPostCallback(this.OnLoginOperationCompleted);
            }
            // Returns before the reply arrives. userState comes back in the completion args, so a
            // caller can tell overlapping logins apart.
            this.InvokeAsync("Login", new object[] {
                            username,
                            password}, this.LoginOperationCompleted, userState);
        }

        /// <summary>
        /// Runs when an async Login ends, whether it succeeded, failed or was cancelled. With no
        /// LoginCompleted subscriber the result is dropped.
        /// </summary>
        private void OnLoginOperationCompleted(object arg) {
            if ((this.LoginCompleted != null)) {
                // The base class passes its completion data as object, so it is cast back before
                // its parts are unpacked.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Error and Cancelled are passed on, not thrown here; they surface when a handler
                // reads Result.
                this.LoginCompleted(this, new LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <remarks/>
    public delegate void LoginCompletedEventHandler(object sender, LoginCompletedEventArgs e);

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class LoginCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        /// <summary>
        /// Holds the raw response values; element 0 is the LoginResult.
        /// </summary>
        private object[] results;

        internal LoginCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            // Kept unread until Result is asked for, so a failed call never exposes them.
            this.results = results;
        }

        /// <remarks/>
        public LoginResult Result {
            get {
                // Throws the call's error wrapped in a TargetInvocationException, or an
                // InvalidOperationException when the call was cancelled. A handler that wants the
                // server's message should read InnerException.
                this.RaiseExceptionIfNecessary();
                // Only reached on success; the cast assumes the first value is a LoginResult.
                return ((LoginResult)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public enum LoginErrorCode {

        /// <remarks/>
        NoError,

        /// <remarks/>
        NotInFormsAuthenticationMode,

        /// <remarks/>
        PasswordNotMatch,
    }
}
