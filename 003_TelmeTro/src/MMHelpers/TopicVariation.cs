/*
 * Sets, reads and reverts a topic's state variation (Normal, Busy, Waiting, Error, Cancel,
 * Deleted) by writing a variation URI onto its business topic and, while Busy, appending a status
 * line to its title. The static SetVariation overloads fill in defaults and pass down to one
 * worker. The map-lookup overload finds the topic by Guid, turns any exception into a logged false
 * result and releases the COM reference. GetVariationUri and GetVariationFromUri convert between a
 * state and a URI built from a business type URI plus a qualifier constant, and
 * GetSPAIMapPartIconPath maps a state to an icon file. An instance captures a Guid, state and text
 * so that Execute can apply them later to a document, while RevertVariations resets tracked topics
 * to Normal.
 */
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using System.Collections.Generic;


namespace TelmeTro.MMHelpers
{

    public partial class TopicVariation
    {
        /// <summary>
        /// Set only while Execute runs, then released and nulled in its finally block so the COM
        /// reference does not outlive the call.
        /// </summary>
        private Topic _topicToUpdate;
        private MMUtils.SPMapPartVariation _variation;
        private string _topicGuid = "";
        private string _variationText = "";
        /// <summary>
        /// GetVariationUri appends each qualifier to a business type URI to form the variation URI
        /// for one state; Normal and None use no qualifier.
        /// </summary>
        public const string BusTopicBusyQualifier = @"//SPConnectorBusy";
        public const string BusTopicWaitingQualifier = @"//SPConnectorWaiting";
        public const string BusTopicBrokenQualifier = @"//SPConnectorError";
        public const string BusTopicCancelledQualifier = @"//SPConnectorCancelled";
        public const string BusTopicDeletedQualifier = @"//SPDeleted";

        #region constructors
        /// <summary>
        /// Only stores the arguments; the topic is not looked up until Execute runs against a
        /// document.
        /// </summary>
        public TopicVariation(string topicGuid, MMUtils.SPMapPartVariation variation, string variationText)
        {
            this._topicGuid = topicGuid;
            this._variation = variation;
            this._variationText = variationText;
        }

        #endregion


        #region public static methods

        /// <summary>
        /// Defaults to using a transaction.
        /// </summary>
        public static bool SetVariation(string mapIdentifier, string topicGuid, MMUtils.SPMapPartVariation variation)
        {
            return SetVariation(mapIdentifier, topicGuid, variation, true);
        }
        public static bool SetVariation(string mapIdentifier, string topicGuid, MMUtils.SPMapPartVariation variation, bool useTransaction)
        {
            // Starts true, so a Guid that matches no topic in the map still reports success; only
            // an exception yields false.
            bool success = true;
            Topic topic = null;
            try
            {
                topic = MMUtils.FindTopicByGuid(mapIdentifier, topicGuid);
                if (topic != null)
                {
                    success = SetVariation(topic, variation, useTransaction);
                }
            }
            catch (System.Exception ex)
            {
                Logging.LogException(ex, "Error setting topic variation");
                success = false;
            }
            finally
            {
                // Runs on success, on failure and when no topic is found, so the topic returned by
                // FindTopicByGuid is always released.
                ComUtilities.Release(topic);
            }

            return success;
        }



        /// <summary>
        /// Forwards an empty variation text.
        /// </summary>
        public static bool SetVariation(Topic aTopic, MMUtils.SPMapPartVariation variation)
        {
            return SetVariation(aTopic, variation, "");
        }

        //Set Variation used by Refresh Call
        public static bool SetVariation(Topic aTopic, MMUtils.SPMapPartVariation variation, bool useMMTransaction)
        {
            // Passes empty text and false as the final flag.
            return SetVariation(aTopic, variation, "", useMMTransaction, false);
        }

        public static bool SetVariation(Topic aTopic, MMUtils.SPMapPartVariation variation, string variationText)
        {
            return SetVariation(aTopic, variation, variationText, true, false);
        }

        /// <summary>
        /// Guids of topics whose variation RevertVariations resets; both RevertVariations overloads
        /// check membership here.
        /// </summary>
        private static HashSet<string> sTopicVariationsChanged = new System.Collections.Generic.HashSet<string>();

		/// <summary>
		/// Floating topics are not in the central topic's subtree, so they are checked separately
		/// before the recursive walk from the central topic.
		/// </summary>
		public static void RevertVariations(IDocument map)
		{
			foreach (Topic floatingTopic in map.AllFloatingTopics)
			{
				if (sTopicVariationsChanged.Contains(floatingTopic.Guid))
				{
					// Resets to Normal with empty text, no transaction and the final flag true.
					TopicVariation.SetVariation(floatingTopic, MMUtils.SPMapPartVariation.Normal, "", false, true);
				}
			}

            RevertVariations(map.CentralTopic);
        }

        /// <summary>
        /// Depth-first: resets this topic if its Guid is tracked, then recurses into every subtopic
        /// returned by get_SubTopics(false).
        /// </summary>
        public static void RevertVariations(Elnerex.MindManager.Interop.Topic topic)
        {
            if (sTopicVariationsChanged.Contains(topic.Guid))
            {
                SetVariation(topic, MMUtils.SPMapPartVariation.Normal, "", false, true);
            }

            var subTopics = topic.get_SubTopics(false);
            foreach (Topic subTopic in subTopics)
            {
                RevertVariations(subTopic);
            }
        }

        #endregion

        public static MMUtils.SPMapPartVariation GetVariation(Topic aTopic)
        {
            return SPConnectorBusinessTopic.GetTopicVariation(aTopic);
        }

        public static string GetSPAIMapPartIconPath(MMUtils.SPMapPartVariation variationType)
        {
            return GetSPAIMapPartIconPath(variationType, false);
        }

        /// <summary>
        /// Appends a file name to the add-in's resource folder. isQuery picks the query icon for
        /// Normal and Error, and both share the non-query icon for Cancel. Busy and Waiting share
        /// one icon, and a state with no case, such as None, returns the folder path alone.
        /// </summary>
        public static string GetSPAIMapPartIconPath(MMUtils.SPMapPartVariation variationType, bool isQuery)
        {
            string path = MMUtils.GetPath(MMUtils.SPAIDirectory.AppResources);

            switch (variationType)
            {

                case MMUtils.SPMapPartVariation.Normal:
                    path += isQuery ? "SP_AddIn_Query_16.png" : "SP_AddIn_16.png"; break;

                case MMUtils.SPMapPartVariation.Error:
                    path += isQuery ? "SP_AddIn_Disconnected_Query_16.png" : "SP_AddIn_Disconnected_16.png"; break;

                case MMUtils.SPMapPartVariation.Busy:
                    path += isQuery ? "BusTopicBusy.png" : "BusTopicBusy.png"; break;

                case MMUtils.SPMapPartVariation.Waiting:
                    path += isQuery ? "BusTopicBusy.png" : "BusTopicBusy.png"; break;

                case MMUtils.SPMapPartVariation.Cancel:
                    path += isQuery ? "SP_AddIn_Disconnected_Query_16.png" : "SP_AddIn_Disconnected_16.png"; break;
                case MMUtils.SPMapPartVariation.Deleted:
                    path += isQuery ? "SP_AddIn_Deleted_16.png" : "SP_AddIn_Deleted_16.png"; break;
            }
            return path;
        }

        /// <summary>
        /// Example: for Error the result is BaseAddInUri followed by busTopicUri and then
        /// "//SPConnectorError". Normal, None and any unlisted state give an empty string, meaning
        /// no variation URI.
        /// </summary>
        public static string GetVariationUri(string busTopicUri, MMUtils.SPMapPartVariation state)
        {
            string result = "";

            switch (state)
            {
                case MMUtils.SPMapPartVariation.Busy:
                    result = MMUtils.BaseAddInUri + busTopicUri + BusTopicBusyQualifier; break;

                case MMUtils.SPMapPartVariation.Waiting:
                    result = MMUtils.BaseAddInUri + busTopicUri + BusTopicWaitingQualifier; break;

                case MMUtils.SPMapPartVariation.Normal:
                    result = ""; break;

                case MMUtils.SPMapPartVariation.Error:
                    result = MMUtils.BaseAddInUri + busTopicUri + BusTopicBrokenQualifier; break;

                case MMUtils.SPMapPartVariation.Cancel:
                    result = MMUtils.BaseAddInUri + busTopicUri + BusTopicCancelledQualifier; break;

                case MMUtils.SPMapPartVariation.Deleted:
                    result = MMUtils.BaseAddInUri + busTopicUri + BusTopicDeletedQualifier; break;
                case MMUtils.SPMapPartVariation.None:
                    result = ""; break;
            }
            return result;
        }


        /// <summary>
        /// Busy and Waiting need an exact match, while Error, Cancel and Deleted match if their URI
        /// appears anywhere inside variationUri, so trailing text after the qualifier is tolerated.
        /// Any other value, including an empty string, yields Normal, so None is never returned.
        /// </summary>
        public static MMUtils.SPMapPartVariation GetVariationFromUri(string busTopicUriQualifier, string variationUri)
        {
            var result = MMUtils.SPMapPartVariation.None;

            if (variationUri == GetVariationUri(busTopicUriQualifier, MMUtils.SPMapPartVariation.Busy))
            {
                result = MMUtils.SPMapPartVariation.Busy;
            }
            else if (variationUri == GetVariationUri(busTopicUriQualifier, MMUtils.SPMapPartVariation.Waiting))
            {
                result = MMUtils.SPMapPartVariation.Waiting;
            }
            else if (variationUri.Contains(GetVariationUri(busTopicUriQualifier, MMUtils.SPMapPartVariation.Error)))
            {
                result = MMUtils.SPMapPartVariation.Error;
            }
            else if (variationUri.Contains(GetVariationUri(busTopicUriQualifier, MMUtils.SPMapPartVariation.Cancel)))
            {
                result = MMUtils.SPMapPartVariation.Cancel;
            }
            else if (variationUri.Contains(GetVariationUri(busTopicUriQualifier, MMUtils.SPMapPartVariation.Deleted)))
            {
                result = MMUtils.SPMapPartVariation.Deleted;
            }
            else
            {
                result = MMUtils.SPMapPartVariation.Normal;
            }

            return result;
        }

        /// <summary>
        /// Searches every topic of doc for the stored Guid and, if one is found, applies the stored
        /// state and text without force, so a read-only document is left unchanged. Exceptions go
        /// to ErrorHandling rather than only to the log.
        /// </summary>
        public void Execute(IDocument doc)
        {
            try
            {
                var topics = doc.Range(MmRange.mmRangeAllTopics);
                _topicToUpdate = (Topic)topics.FindByGuid(this._topicGuid);

                if (_topicToUpdate != null)
                {
                    setTopicVariation(_topicToUpdate, _variation, _variationText);
                }
            }
            catch (System.Exception ex)
            {
                ErrorHandling.HandleException(ex);
            }
            finally
            {
                ComUtilities.Release(_topicToUpdate);
                _topicToUpdate = null;
            }

        }

        #region private static methods
        /// <summary>
        /// Acts only when the document is editable or force is set. If the topic is currently Busy,
        /// its status line is stripped first, so that setting Busy again does not stack a second
        /// line. The new URI is then written, and only Busy adds a status line, using the resource
        /// refresh text when variationText is blank. Exceptions are logged and swallowed.
        /// </summary>
        private static void setTopicVariation(Topic aTopic, MMUtils.SPMapPartVariation variation, string variationText, bool force = false)
        {
            if (aTopic.Document.IsEditable || force)
            {
                string currentTopicText = "";

                try
                {
                    currentTopicText = aTopic.Title.Text;

                    var state = SPConnectorBusinessTopic.GetTopicVariation(aTopic);

                    if (state == MMUtils.SPMapPartVariation.Busy)
                    {
                        removeTopicVariationText(aTopic, force);
                    }

                    Logging.Log("Setting topic variation to " + variation.ToString());
                    var variationUri = GetVariationUri(aTopic.BusinessTopic.BusinessTypeUri, variation);
                    aTopic.BusinessTopic.BusinessTypeVariationUri = variationUri;
                    if (variation == MMUtils.SPMapPartVariation.Busy)
                    {
                        if (Utils.IsBlank(variationText))
                        {
                            variationText = Res.ActivityText_RefreshText;
                        }

                        setTopicVariationText(aTopic, variationText, force);
                    }
                }
                catch (System.Exception ex)
                {
                    Logging.LogException(ex, "Error setting topic variation");
                }
            }
        }

        private static void setTopicVariationText(Topic aTopic, string messageText, bool force = false)
        {
            if (aTopic.Document.IsEditable || force)
            {
                bool isJp = false;
                // A MindManager language starting with "ja" selects plain-text insertion instead
                // of the RTF block.
                if(MMAppContext.Instance.MMApp.MindManagerLanguage.StartsWith("ja"))
                {
                    isJp = true;
                }
                // Adds a line break so the message sits on its own line after the title, where
                // removeTopicVariationText cuts it off.
                aTopic.Title.Text = aTopic.Title.Text + System.Environment.NewLine;
                // RTF wrapper that renders the message in small bold Arial in dark grey, followed
                // by a paragraph break.
                string strResult = @"{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fmodern\fprq1\fcharset0 Arial;}}
{\colortbl ;\red50\green50\blue50;}
\viewkind4\uc1\pard\cf1\b\f0\fs16" + messageText + @"\par
}
";
				if (isJp)
                {
                    // Inserts at one past the current title length, after the line break just
                    // added.
                    aTopic.Title.InsertText(aTopic.Title.Text.Length + 1, messageText);
                }
                else
                {
                    aTopic.Title.InsertTextRTF(aTopic.Title.Text.Length + 1, strResult);
                }
            }
        }

        private static void removeTopicVariationText(Topic aTopic, bool force = false)
        {
            if (aTopic.Document.IsEditable || force)
            {
                // Keeps everything before the first line feed; a title with no line feed (-1) or
                // one starting with it (0) is left unchanged.
                int startIndexOfRefreshText = aTopic.Title.Text.IndexOf("\n");
                if (startIndexOfRefreshText > 0)
                {
                    aTopic.Title.Text = aTopic.Title.Text.Substring(0, startIndexOfRefreshText);
                }
            }
        }
        #endregion
    }
}
