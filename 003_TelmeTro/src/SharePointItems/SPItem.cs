using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.SiteConnections;
using TelmeTro.UI_Components;

namespace TelmeTro.SharePointItems
{
    /// <summary>
    /// New SharePoint items: in a list that is known (the list's create form, through CRUDItem), or
    /// in a list the user picks in a dialog, either as a create form again or, with topics, as one
    /// item a topic, sent through SPAddQueue.
    /// </summary>
    public static class SPItem
    {
        /// <summary>
        /// Opens the create form of the list for a new item or folder under folderPath.
        /// </summary>
        public static void Create(string siteUrl, string listID, string folderPath, bool isFolder)
        {
            CRUDItem crudItem = new CRUDItem(siteUrl, listID, folderPath, isFolder);
            crudItem.create();
        }

        public static void DialogCreate(Elnerex.MindManager.Interop.Application mmApp, SPSiteConnections siteConnections, string siteUrl,
            List<DraraVan.Connectors.List.ListTypes> allowedListTypes, string folderPath, bool isFolder)
        {
            DialogCreate(mmApp, siteConnections, siteUrl, allowedListTypes, folderPath, isFolder, null);
        }

        /// <summary>
        /// The user picks a site of siteConnections (siteUrl, when given, is chosen first) and one of
        /// its lists of the allowed types. With topics, each topic becomes a new item of that list
        /// and is linked to it; without, the list's create form opens. Cancel does nothing.
        /// </summary>
        public static void DialogCreate(Elnerex.MindManager.Interop.Application mmApp, SPSiteConnections siteConnections, string siteUrl,
            List<DraraVan.Connectors.List.ListTypes> allowedListTypes, string folderPath, bool isFolder, List<Topic> topics)
        {
            DraraVan.Connectors.List targetList = null;
            string targetSiteUrl = null;
            using (frmSPItemCreate dialog = new frmSPItemCreate(siteConnections, siteUrl, allowedListTypes, topics != null))
            {
                if (dialog.ShowDialog() != DialogResult.OK)
                    return;
                targetList = dialog.SelectedList;
                targetSiteUrl = dialog.SelectedSiteConnection.SiteUrl;
            }

            if (topics == null)
            {
                Create(targetSiteUrl, targetList.ID, folderPath, isFolder);
            }
            else
            {
                sendToList(topics, targetList);
            }
        }

        /// <summary>
        /// Queues one item creation a topic (their subtopics stay in the map only) and runs the
        /// queue; each topic becomes a linked result topic as its item is written.
        /// </summary>
        private static void sendToList(List<Topic> topics, DraraVan.Connectors.List targetList)
        {
            CommandErrors errors = new CommandErrors();
            SPAddQueue addQueue = new SPAddQueue(Guid.NewGuid().ToString(), "", ref errors);
            foreach (Topic topic in topics)
            {
                addQueue.AddToSendQueue(topic, false, targetList, true);
            }

            // The queue keeps its results after serial execution, so it is disposed once it has
            // finished, or here when it did not start.
            addQueue.ExecutionFinished += delegate(object sender) { addQueue.Dispose(); };
            if (!addQueue.Execute(true))
            {
                addQueue.Dispose();
            }
        }
    }
}
