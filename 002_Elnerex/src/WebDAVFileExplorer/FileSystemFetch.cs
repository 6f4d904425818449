using System;
using System.Collections.Generic;
using System.IO;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// One file or folder as a fetch finds it: the values of a File Explorer topic's properties.
    /// </summary>
    class FileExplorerEntry
    {
        internal string Name;
        internal string Url;
        internal bool IsFolder;
        internal string Created;
        internal string Modified;
        internal string Size;
    }

    /// <summary>
    /// Fills a folder topic from a local folder: its subfolders and files become folder and file
    /// topics with their properties; SmartRefresh brings the topics up to date.
    /// </summary>
    class FileSystemFetch
    {
        internal const string FetchType = "FileSystem";

        private string m_path;
        private Topic m_topic;
        private string m_BTFolderUri;
        private string m_BTFileUri;

        internal FileSystemFetch(string pPath, Topic pTopic, string pBTFolderUri, string pBTFileUri)
        {
            m_path = pPath;
            m_topic = pTopic;
            m_BTFolderUri = pBTFolderUri;
            m_BTFileUri = pBTFileUri;
        }

        /// <summary>
        /// Replaces the topic's subtopics with the folder's entries.
        /// </summary>
        internal void Fetch()
        {
            Commons.DeletSubTopics(m_topic);
            Commons.MakeFileExplorerBTopic(ref m_topic);
            Commons.SetFetchType(ref m_topic, FetchType);
            FileExplorerEntry folder = GetEntry(new DirectoryInfo(m_path), m_path);
            m_topic.Text = folder.Name;
            SetProperties(m_topic, folder);
            foreach (FileExplorerEntry entry in GetEntries(m_path))
                AddTopic(m_topic, entry, m_BTFolderUri, m_BTFileUri);
        }

        /// <summary>
        /// A folder topic gets the folder's entries (new ones added, gone ones deleted, the others
        /// updated); a file topic gets the file's properties.
        /// </summary>
        internal void SmartRefresh(string pPath, Topic pTopic)
        {
            if (Directory.Exists(pPath))
            {
                SetProperties(pTopic, GetEntry(new DirectoryInfo(pPath), pTopic.Hyperlink.Address));
                RefreshSubTopics(pTopic, new DirectoryInfo(pPath).FullName, GetEntries(pPath), m_BTFolderUri, m_BTFileUri);
            }
            else
            {
                SetProperties(pTopic, GetEntry(new FileInfo(pPath), pTopic.Hyperlink.Address));
            }
        }

        private static List<FileExplorerEntry> GetEntries(string pPath)
        {
            DirectoryInfo directory = new DirectoryInfo(pPath);
            List<FileExplorerEntry> entries = new List<FileExplorerEntry>();
            foreach (DirectoryInfo info in directory.GetDirectories())
                entries.Add(GetEntry(info, info.FullName));
            foreach (FileInfo info in directory.GetFiles())
                entries.Add(GetEntry(info, info.FullName));
            return entries;
        }

        private static FileExplorerEntry GetEntry(FileSystemInfo pInfo, string pUrl)
        {
            FileExplorerEntry entry = new FileExplorerEntry();
            entry.Name = pInfo.Name;
            entry.Url = pUrl;
            entry.IsFolder = pInfo is DirectoryInfo;
            entry.Created = pInfo.CreationTime.ToString();
            entry.Modified = pInfo.LastWriteTime.ToString();
            entry.Size = entry.IsFolder ? "" : ((FileInfo)pInfo).Length.ToString();
            return entry;
        }

        /// <summary>
        /// Adds a read-only folder or file topic for the entry under the folder topic; it takes the
        /// folder's fetch type, and a remote one shows the business type's remote variation.
        /// </summary>
        internal static void AddTopic(Topic pParent, FileExplorerEntry pEntry, string pBTFolderUri, string pBTFileUri)
        {
            Topic aTopic = pParent.AddSubTopic(pEntry.Name);
            string fetchType = Commons.GetFetchType(aTopic);
            Commons.MakeFileExplorerBTopic(ref aTopic);
            Commons.SetFetchType(ref aTopic, fetchType);
            aTopic.BusinessTopic.BusinessTypeUri = pEntry.IsFolder ? pBTFolderUri : pBTFileUri;
            if (fetchType != FetchType)
                aTopic.BusinessTopic.BusinessTypeVariationUri = pEntry.IsFolder ? Commons.FEBTFoldervariation_URI : Commons.FEBTFilervariation_URI;
            SetProperties(aTopic, pEntry);
            Utility.SetHyperlink(aTopic, pEntry.Url);
            aTopic.Hyperlink.Absolute = true;
            Commons.MakeTopicReadOnly(aTopic);
        }

        internal static void SetProperties(Topic pTopic, FileExplorerEntry pEntry)
        {
            CustomProperties properties = pTopic.DataContainer.CustomProperties;
            properties.SetCustomPropertyValue(pEntry.IsFolder ? "foldername" : "filename", pEntry.Name);
            properties.SetCustomPropertyValue("datecreated", Commons.GetTimeString(pEntry.Created));
            properties.SetCustomPropertyValue("datemodified", Commons.GetTimeString(pEntry.Modified));
            properties.SetCustomPropertyValue("url", pEntry.Url);
            if (!pEntry.IsFolder)
                properties.SetCustomPropertyValue("size", Commons.GetFileSizeinKB(pEntry.Size));
        }

        /// <summary>
        /// Matches the folder topic's File Explorer subtopics to the entries of the folder pFolder by
        /// their links: a match is updated, an entry without a topic gets one, a topic whose link
        /// lies in pFolder but has no entry goes. Topics the user added, linking elsewhere, stay.
        /// </summary>
        internal static void RefreshSubTopics(Topic pTopic, string pFolder, List<FileExplorerEntry> pEntries, string pBTFolderUri, string pBTFileUri)
        {
            Dictionary<string, Topic> topics = new Dictionary<string, Topic>();
            foreach (Topic aTopic in pTopic.get_SubTopics(true))
            {
                if (Commons.IsFileExplorerBusinessTopic(aTopic) && aTopic.HasHyperlink)
                    topics[aTopic.Hyperlink.Address] = aTopic;
            }
            foreach (FileExplorerEntry entry in pEntries)
            {
                Topic aTopic;
                if (topics.TryGetValue(entry.Url, out aTopic))
                {
                    SetProperties(aTopic, entry);
                    topics.Remove(entry.Url);
                }
                else
                    AddTopic(pTopic, entry, pBTFolderUri, pBTFileUri);
            }
            char[] separators = { '/', '\\' };
            foreach (Topic aTopic in topics.Values)
            {
                string link = aTopic.Hyperlink.Address.TrimEnd(separators);
                if (link.Substring(0, link.LastIndexOfAny(separators) + 1).TrimEnd(separators) == pFolder.TrimEnd(separators))
                    aTopic.Delete();
            }
        }
    }
}
