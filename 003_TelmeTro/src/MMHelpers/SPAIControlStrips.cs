/*
 * Registers an external control strip type with the host and adds View and Edit commands that open
 * the selected topic's stored item URL. Connect must run once first: it keeps the strip registry,
 * registers the strip type, adds both commands with their Click, UpdateState and UpdateCommand
 * handlers, then sets the strip's friendly name. A click goes to gotoTopicLink, which reads the
 * edit or view URL attribute and opens it in the embedded viewer when that add-in was found, else
 * in an external browser. Disconnect unregisters the strip type and releases every COM object the
 * class holds.
 */
using System;
using System.Drawing;
using Elnerex.MindManager.Interop;
using System.IO;
using System.Drawing.Imaging;

using System.Windows.Forms;
using Application = Elnerex.MindManager.Interop.Application;
using TelmeTro.MMHelpers;

namespace TelmeTro.MMHelpers
{
    /// <summary>
    /// Containts Control strips for the GALVOMEX.  These are used when connected natively 
    /// via the GALVOMEX.dll and show up as a vertical list on the left side of the node.
    /// </summary>
    public class SPAIControlStrips
    {

        #region CONSTANTS



        /// <summary>
        /// Appended to BaseAddInUri to form the single identifier used for both registration and
        /// unregistration, so the two always match.
        /// </summary>
        public const string SPExternalStripQualifier = "//ControlStrips//SPExternalStrip";
        
        #endregion

        #region PROPERTIES
        

        //ControlStripType for GALVOMEX usage.
        private ControlStripType _spControlStripType;
        
        //ControlStripTypeRegistry for compatibility add-in on MM8 usage.
        private ControlStripTypeRegistry _controlStripRegistry;

        

        //anchor controls

        private Elnerex.MindManager.Interop.Command _cmdGotoViewLink;
        private Elnerex.MindManager.Interop.Command _cmdGotoEditLink;
       
        #endregion


        //--------------------------------------------------------------------------------------------------------------
        //              INIT SECTION
        //--------------------------------------------------------------------------------------------------------------
        #region INIT SECTION

        /// <summary>
        /// Called once on connect on main addin class.
        /// </summary>
        public void Connect(Application app)
        {
            Logging.Log("Connecting SP Control Strip");
            // Must be set before registerExternalSPControlStrip, which registers through this
            // stored registry.
            _controlStripRegistry = app.ControlStripTypeRegistry;

            //Register control strips.
            registerExternalSPControlStrip();

            // Each command is added under the add-in's ProgId with a fixed name; Click navigates,
            // UpdateState enables it and UpdateCommand refreshes its tooltip.
            _cmdGotoViewLink = app.Commands.Add(TelmeTro.Connect.ProgId, "SPGotoViewLink");
            _cmdGotoViewLink.Caption = "View";
            _cmdGotoViewLink.Click += _cmdGotoViewLink_Click;
            _cmdGotoViewLink.UpdateState += _cmdGotoViewLink_UpdateState;
            _cmdGotoViewLink.UpdateCommand += _cmdGotoViewLink_UpdateCommand;
            _cmdGotoEditLink = app.Commands.Add(TelmeTro.Connect.ProgId, "SPGotoEditLink");
            _cmdGotoEditLink.Caption = "Edit";
            _cmdGotoEditLink.Click += _cmdGotoEditLink_Click;
            _cmdGotoEditLink.UpdateState += _cmdGotoEditLink_UpdateState;
            _cmdGotoEditLink.UpdateCommand += _cmdGotoEditLink_UpdateCommand;
            
            //Icon tooltip
            Logging.Log("Setting control strip friendly name.");
            // Reached only after registration succeeded, because a failed registration throws and
            // ends Connect before any command is added.
            _spControlStripType.FriendlyName = Res.ControlStripIcon_ToolTip;
     
        }
        

        /// <summary>Invoked from the main AppContext when a topic's fill color/pattern has changed.</summary>
        public void UpdateTooltip(Topic aTopic)
        {
        }




        void _cmdGotoEditLink_Click()
        {
            gotoTopicLink(true);
        }

        /// <summary>
        /// Enabled regardless of selection; a click with no selected topic does nothing, since
        /// gotoTopicLink checks for null.
        /// </summary>
        void _cmdGotoEditLink_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            pEnabled = true;                    
        }

        /// <summary>
        /// The tooltip is rebuilt on every update from the currently selected topic's edit URL, and
        /// the topic is released afterwards.
        /// </summary>
        void _cmdGotoEditLink_UpdateCommand()
        {
            /////////////////////
            //required. needs a topic passed..
            Topic selectedTopic = null;
            try
            {
                selectedTopic = MMUtils.GetSelectedTopic();
                string itemUrl = getItemUrl(selectedTopic, true);
                _cmdGotoEditLink.ToolTip  = "The item's SharePoint URL:  " + itemUrl;
            }
            finally
            {
                ComUtilities.Release(selectedTopic);
            }
        }

        void _cmdGotoViewLink_Click()
        {
            gotoTopicLink(false);
        }

        void _cmdGotoViewLink_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            pEnabled = true;  
        }

        /// <summary>
        /// Same as the edit variant but shows the view URL.
        /// </summary>
        void _cmdGotoViewLink_UpdateCommand()
        {
            /////////////////////
            //required. needs a topic passed..
            Topic selectedTopic = null;
            try
            {
                selectedTopic = MMUtils.GetSelectedTopic();
                string itemUrl = getItemUrl(selectedTopic, false);
                _cmdGotoViewLink.ToolTip = "The item's SharePoint URL:  " + itemUrl;
            }
            finally
            {
                ComUtilities.Release(selectedTopic);
            }
        }

        /// <summary>
        /// Unregistration runs in try and the releases in finally, so the COM references are
        /// dropped even if unregistering fails; all four fields are nulled after release.
        /// </summary>
        public void Disconnect(Application app)
        {
            try
            {
                unregisterExternalControlStrip(app);
            }
            finally
            {
                ComUtilities.Release(_spControlStripType);
                _spControlStripType = null;

                ComUtilities.Release(_cmdGotoViewLink);
                _cmdGotoViewLink = null;

                ComUtilities.Release(_cmdGotoEditLink);
                _cmdGotoEditLink = null;

                ComUtilities.Release(_controlStripRegistry);
                _controlStripRegistry = null;
            }

        }


        
        
        /// <summary>Attempts to register the external control strip with MM.</summary>
        private void registerExternalSPControlStrip()
        {
            // Both the blank-path and missing-file checks and any caught exception end up in one
            // error string, so the caller receives a plain Exception carrying only that message.
            bool success = true;
            string error = "";
            
            try
            {
                Logging.Log("Registering Control Strip");
                string imagePathIcon = MMUtils.GetSpaiControlStripIcon();
                Logging.Log("Icon Path is " + imagePathIcon);
                
                //ensure the  file exists.
                if (Utils.IsBlank(imagePathIcon))
                {
                    Logging.Log("icon path is blank!");
                    error = "SharePoint control strip icon path is blank.";
                    success = false;
                }
                else
                {

                    // A path that is set but points to no file is reported with the path included
                    // in the message.
                    if (!File.Exists(imagePathIcon))
                    {
                        Logging.Log("icon path not found!");
                        error = Utils.StringFormat(Res.ErrMsg_CantFindControlStipIcon, imagePathIcon);
                        success = false;
                    }
                    else
                    {                     
                        
                        //inactive by default.  External Strip.
                        _spControlStripType = _controlStripRegistry.RegisterControlStripType(GetExternalSPControlStripUri(), imagePathIcon, false);

                    }
                }
            }
            catch (Exception ex)
            {
                error = ex.Message;
                success = false;
            }

            
            // The throw sits after the catch, so validation failures and registration exceptions
            // reach Connect the same way.
            if (!success)
            {
                throw new Exception(error);
            }
        }


        
        
        /// <summary>Un-registers the control strip with MM.</summary>
        private void unregisterExternalControlStrip(Application app)
        {
            try
            {
                // Uses the application's registry directly rather than the stored one; failures
                // are logged and do not stop Disconnect's releases.
                app.ControlStripTypeRegistry.UnRegisterControlStripType(GetExternalSPControlStripUri());     
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unregistering SharePoint External Control strip.");
            }
        }



        /// <summary>
        /// Static so the identifier can be built without an instance of this class.
        /// </summary>
        public static string GetExternalSPControlStripUri()
        {
            return MMUtils.BaseAddInUri + SPExternalStripQualifier;
        }

        #endregion



        //--------------------------------------------------------------------------------------------------------------
        //              TOPIC LINKS.
        //--------------------------------------------------------------------------------------------------------------
        #region TOPIC LINKS


        private void gotoTopicLink(bool gotoEdit)
        {
            Topic selectedTopic = null;

            try
            {
                selectedTopic = MMUtils.GetSelectedTopic();
                if (selectedTopic != null)
                {
                    string itemUrl = getItemUrl(selectedTopic, gotoEdit);

                    // Chooses the embedded viewer when its add-in was found at initialization,
                    // else the system's external browser.
                    if (MMAppContext.Instance.EmbeddedBrowser.IsBrowserAddInEnabled)
                        MMAppContext.Instance.EmbeddedBrowser.InvokeMMBrowser(itemUrl);
                    else
                        Utils.OpenInExternalBrowser(itemUrl);
                }
            }
            finally
            {
                ComUtilities.Release(selectedTopic);
            }
        }


        /// <summary>
        /// Returns the stored edit URL attribute when useEdit is true, otherwise the view URL
        /// attribute, as stored on the topic.
        /// </summary>
        private string getItemUrl(Topic aTopic, bool useEdit)
        {
            string retVal = "";

            if (useEdit)
                retVal = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ItemEditUrl);
            else
                retVal = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ItemViewUrl);


            return retVal;

        }
        #endregion


        
    }
}
