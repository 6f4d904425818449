/*
 * Runs as a background worker that reads the published SharePoint links and registers each link's
 * container URI as a site connection, skipping any URI already registered. The first exception
 * ends the whole loop, is logged with the last URL tried, and is shown to the user.
 */
using System;
using System.Collections.Generic;

using DraraVan.Connectors;
using DraraVan.Utilities;

using TelmeTro.SiteConnections;

namespace TelmeTro.Utilities
{
	/// <summary>
	/// Summary description for SPHiveWorker.
	/// </summary>
	public class SPHiveWorker : SPAIBackGroundWorker
	{
		public SPHiveWorker()
        {
            _logOperationDescription = "Retrieving SP Connections from Hive";
        }

        protected override void doWork()
        {
            checkForExistingSharePointLinks();
        }

        private void checkForExistingSharePointLinks()
        {
            // Kept outside the try so the catch can name the link that failed.
            string url = "";
            try
            {
                List<string> sharePointLinks = PublishedLinks.SharePointLinks;
                foreach (string link in sharePointLinks)
                {
                    url = link;

                    // normalize in this case is just getting rid of the "extra" stuff.
                    var uri = General.BuildContainerUri(url);

                    // The check uses AbsoluteUri, so links that reduce to the same container are
                    // added once.
                    if (false == AppSiteConnections.Connections.ContainsSiteConnectionUrl(uri.AbsoluteUri))
                    {
                        AppSiteConnections.Connections.AddSiteConnection(uri.AbsoluteUri, uri.AbsoluteUri, true);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, $"Error reading MOSS sites.  Last attempted site url = {url}");
                UIMessaging.ShowErrorMsg($"{Res.ErrMsg_ReadingMOSSSites}  {ex.Message}");
            }
        }
	}
}
