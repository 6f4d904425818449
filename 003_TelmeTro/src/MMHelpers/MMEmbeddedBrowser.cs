/*
 * Watches the host application's embedded viewer add-in and refreshes the active map after the
 * user leaves an item edit or new form. Initialize looks up the add-in, subscribes to its
 * URL-loaded event and picks a refresh gesture from settings. Each load passes the new URL to
 * urlChanged, which reacts to the URL kept in _lastUrl from the previous load. Leaving an edit
 * form refreshes stand-alone topics for that URL. Leaving an edit or new form records the site
 * prefix, and query topics are refreshed either at once or when about:blank loads. Dispose
 * detaches the handler, and InvokeMMBrowser navigates through a separately fetched add-in
 * reference.
 */
using System;
using System.Linq;
using Elnerex.MindManager.Interop;
using System.Collections.Generic;


using MindManagerViewer;
using Microsoft.CSharp.RuntimeBinder;

namespace TelmeTro.MMHelpers
{

    public class MMEmbeddedBrowser : IDisposable
    {
        //------ Constants ------
        private List<string> _modifiedSiteUrls = new List<string>();

        /// <summary>
        /// Starts empty, so the first load can never count as leaving a form.
        /// </summary>
        private string _lastUrl = "";

        /// <summary>
        /// True until Initialize finds no add-in; gotoTopicLink in the control strips reads it to
        /// choose between the embedded and the external browser.
        /// </summary>
        private bool _isBrowserAddInEnabled = true;
        

        /// <summary>
        /// Both form names are matched as substrings anywhere in the URL, query string included.
        /// </summary>
        private readonly string _editFormName = "EditForm.aspx";
        private readonly string _newFormName = "NewForm.aspx";



        
        //------ Properties ------
        private IViewer _viewerAddIn;
        /// <summary>
        /// The same delegate instance is kept so Dispose can remove exactly the handler that was
        /// added.
        /// </summary>
        private BrowserUrlLoadedEventHandler _browserURLloadEventHandler;
        private RefreshGesture _refreshGesture;
        


        /// <summary>
        /// Returns true even when the add-in is absent, because that case only clears
        /// IsBrowserAddInEnabled; false comes only from an exception, which is logged and also
        /// shown to the user.
        /// </summary>
        public bool Initialize(Application mmApp)
        {
            bool success = true;
            
            try
            {
                // getViewerAddIn swallows its own errors, so a failed lookup arrives here as a
                // null _viewerAddIn rather than an exception.
                getViewerAddIn(mmApp);
                if (_viewerAddIn != null)
                {
                    _isBrowserAddInEnabled = true;
                    _browserURLloadEventHandler = new BrowserUrlLoadedEventHandler(viewerAddIn_BrowserUrlLoaded);
                    _viewerAddIn.BrowserUrlLoaded += _browserURLloadEventHandler;

                    // The setting decides whether site refreshes wait for about:blank
                    // (BrowserClose) or run on each form exit (URLChanged).
                    if (Properties.Settings.Default.UpdateOnBrowserClose)
                        _refreshGesture = RefreshGesture.BrowserClose;
                    else
                        _refreshGesture = RefreshGesture.URLChanged;
                }
                else
                {
                    _isBrowserAddInEnabled = false;
                }
                
                return success;
            }
            catch (Exception ex) 
            {
                Logging.LogException(ex, "error initializing viewer add in.");
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_Initialization, Utils.GetAppName(), ex.Message));
                return false;
            }
        }
        
        

        

        /// <summary>Attempts to retrieve the mm Viewer add-in. </summary>
        private void getViewerAddIn(Application mmApp)
        {
            
            // On MM 8.0 or 9.0 with no MMBrowser installed, this should return null.
            try
            {
                // on MM 8.0 / 9.0, this will throw.
                _viewerAddIn = (mmApp.GetAddInByProgramId("Elnerex.Mm8Browser.AddIn")) as IViewer;
            }
            catch (Exception ex)
            {
                /* suppress errors */
                Logging.LogException(ex, "Error callling GetAddInByProgramId for Mm8Browser.  Assuming the Browser MM AddIn is not installed.");
            }           
        }

        

       

        public void Dispose()
        {
            try
            {
                if (_viewerAddIn != null)
                {
                    _viewerAddIn.BrowserUrlLoaded -= _browserURLloadEventHandler;
                }

                _browserURLloadEventHandler = null;
                _viewerAddIn = null;
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error cleaning up viewer add in");
            }

        
        }



        

        public bool IsBrowserAddInEnabled
        {
            get
            {
                return _isBrowserAddInEnabled;
            }
        }

        /// <summary>
        /// The event carries no arguments, so the current URL is read back from the add-in;
        /// exceptions are logged so they do not escape into the host's event call.
        /// </summary>
        void  viewerAddIn_BrowserUrlLoaded()
        {
            try
            {
                urlChanged(_viewerAddIn.BrowserURL);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error handling browser URL load.");
            }
        }

        


        private void urlChanged(string url)
        {
            // check exit..  atm there is no event that signifies the browser "add in" is closed.
            if (url.Contains("about:blank"))
            {
                // In URLChanged mode about:blank does nothing beyond becoming the new _lastUrl.
                if (_refreshGesture == RefreshGesture.BrowserClose)
                    updateQueryMapParts(_modifiedSiteUrls);               
            }
            else
            {
                if (_lastUrl.Contains(_editFormName) || _lastUrl.Contains(_newFormName))
                {
               
                    // if _editUrl, handle any stand alone topics.
                    if (_lastUrl.Contains(_editFormName))
                        updateStandAloneMapParts(_lastUrl);
               
                
               
                
                    // for query topics, collect all plausible site urls and call an update on all of them... 
                    string siteUrl = "";

                    // The site URL is everything before the first "/Lists/"; form URLs without
                    // that segment add no site.
                    if (_lastUrl.Contains("/Lists/"))
                    {   
                        int pos = _lastUrl.IndexOf("/Lists/");
                        siteUrl = _lastUrl.Substring(0, pos);                   
                        _modifiedSiteUrls.Add(siteUrl);
                    }



                    if (_modifiedSiteUrls != null && _modifiedSiteUrls.Count > 0)
                    {
                        if (_refreshGesture == RefreshGesture.URLChanged)
                            updateQueryMapParts(_modifiedSiteUrls);
                    }

                    // Cleared after each refresh in URLChanged mode; in BrowserClose mode the
                    // collected sites stay pending until about:blank arrives.
                    if (_refreshGesture == RefreshGesture.URLChanged)
                        _modifiedSiteUrls.Clear();
                }

            }


             
            // Every URL is stored, about:blank included, so the next call compares against it.
            _lastUrl = url;
        }

        /// <summary>
        /// Does nothing when no document is active, so pending sites are simply not refreshed then.
        /// </summary>
        private void updateQueryMapParts(List<string> siteUrls)
        {
            Document mmDoc = MMAppContext.Instance.MMApp.ActiveDocument;
            if (mmDoc != null)
            {
                TelmeTro.Commands.SyncManager.Instance.RefreshMap(mmDoc, true, siteUrls, false);
            }
        }

        private void updateStandAloneMapParts(string editUrl)
        {
            Document mmDoc = MMAppContext.Instance.MMApp.ActiveDocument;
            if (mmDoc != null)
            {
                TelmeTro.Commands.SyncManager.Instance.RefreshStandAloneTopics(mmDoc, true, editUrl);
            }
        }




        /////<summary>Invokes the MM internal browser to navigate to the passed URL.</summary>
        ///<param name="url">String value specifying the URL whose content to open in the built-in browser.</param>
        public void InvokeMMBrowser(string url)
        {
            // The Uri constructor throws on a relative or malformed string; that is logged and no
            // navigation happens.
            try
            {
                Uri browserURI = new Uri(url);
                this.InvokeMMBrowser(browserURI);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error going to browser.");
            }
        }


        /////<summary>Invokes the MM internal browser to navigate to the passed URI.</summary>
        ///<param name="browserURI">URI object reference whose content to open in the built-in browser.</param>
        public void InvokeMMBrowser(Uri browserURI)
        {
            // Fetches and releases its own add-in reference instead of using _viewerAddIn, so it
            // does not depend on Initialize; the direct cast and the missing catch let failures
            // reach the caller.
            IViewer spViewerAddIn = null;       
            
            try
            {
                spViewerAddIn = (IViewer)MMAppContext.Instance.MMApp.GetAddInByProgramId("Elnerex.Mm8Browser.AddIn");
                
                if (spViewerAddIn != null)
                {
                    spViewerAddIn.OpenViewerPane();
                    // AbsoluteUri passes the escaped, normalized form of the address.
                    spViewerAddIn.EditDocument(browserURI.AbsoluteUri);
                }
            }
            finally
            {
                if (spViewerAddIn != null)
                    ComUtilities.Release(spViewerAddIn);
                spViewerAddIn = null;
            }
        }


        /// <summary>
        /// Unknown is the default, so _refreshGesture stays Unknown when no add-in was found and
        /// neither refresh path runs.
        /// </summary>
        public enum RefreshGesture
        {
            Unknown = 0,
            BrowserClose = 1,
            URLChanged = 2
        }

    }


    




}
