using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// Fills a folder topic from a WebDAV folder over HTTP (PROPFIND): its subfolders and files
    /// become folder and file topics with their properties; the smart refreshes bring them up to date.
    /// An HTTP error such as 404 comes back to the caller as a WebException.
    /// </summary>
    class SharepointFetch
    {
        internal const string FetchType = "WebDAV";

        private const string m_propfind = "<?xml version=\"1.0\" encoding=\"utf-8\"?><D:propfind xmlns:D=\"DAV:\"><D:prop>"
            + "<D:creationdate/><D:getlastmodified/><D:getcontentlength/><D:resourcetype/></D:prop></D:propfind>";

        private string m_address;
        private Topic m_topic;
        private string m_BTFolderUri;
        private string m_BTFileUri;
        private CredentialCache m_credentialCache;

        internal SharepointFetch(string pAddress, Topic pTopic, string pBTFolderUri, string pBTFileUri)
        {
            m_address = pAddress;
            m_topic = pTopic;
            m_BTFolderUri = pBTFolderUri;
            m_BTFileUri = pBTFileUri;
        }

        /// <summary>
        /// The credentials the fetch used: a user and password given in the address are kept
        /// under the folder link for the Digest scheme.
        /// </summary>
        internal CredentialCache CustomCredentialCache
        {
            get { return m_credentialCache; }
        }

        /// <summary>
        /// Replaces the topic's subtopics with the WebDAV folder's entries.
        /// </summary>
        internal void Fetch()
        {
            m_credentialCache = new CredentialCache();
            string[] user = new Uri(m_address).UserInfo.Split(new char[] { ':' }, 2);
            if (user[0].Length > 0)
                m_credentialCache.Add(new Uri(Commons.GetFolderlinkfromHyperlink(m_address)), "Digest",
                    new NetworkCredential(Uri.UnescapeDataString(user[0]), user.Length > 1 ? Uri.UnescapeDataString(user[1]) : ""));
            FileExplorerEntry folder;
            List<FileExplorerEntry> entries = PropFind(m_address, 1, m_credentialCache, out folder);

            Commons.DeletSubTopics(m_topic);
            Commons.MakeFileExplorerBTopic(ref m_topic);
            Commons.SetFetchType(ref m_topic, FetchType);
            m_topic.BusinessTopic.BusinessTypeVariationUri = Commons.FEBTFoldervariation_URI;
            m_topic.Text = folder.Name;
            FileSystemFetch.SetProperties(m_topic, folder);
            foreach (FileExplorerEntry entry in entries)
                FileSystemFetch.AddTopic(m_topic, entry, m_BTFolderUri, m_BTFileUri);
        }

        /// <summary>
        /// Brings the folder topic and its subtopics up to date with the WebDAV folder, pDepth
        /// being the PROPFIND depth.
        /// </summary>
        internal void FolderSmartRefresh(string pAddress, Topic pTopic, int pDepth, CredentialCache pCache)
        {
            FileExplorerEntry folder;
            List<FileExplorerEntry> entries = PropFind(pAddress, pDepth, pCache, out folder);
            FileSystemFetch.SetProperties(pTopic, folder);
            FileSystemFetch.RefreshSubTopics(pTopic, new Uri(pAddress).AbsoluteUri, entries, m_BTFolderUri, m_BTFileUri);
        }

        /// <summary>
        /// Brings the file topic's properties up to date with the file on the WebDAV server.
        /// </summary>
        internal void FileSmartRefresh(Topic pTopic, CredentialCache pCache)
        {
            FileExplorerEntry file;
            PropFind(pTopic.Hyperlink.Address, 0, pCache, out file);
            FileSystemFetch.SetProperties(pTopic, file);
        }

        /// <summary>
        /// Sends a PROPFIND for the address: pSelf gets the address's own entry (its url is the
        /// address as given), the result the entries below it.
        /// </summary>
        private static List<FileExplorerEntry> PropFind(string pAddress, int pDepth, CredentialCache pCache, out FileExplorerEntry pSelf)
        {
            Uri address = new Uri(pAddress);
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(address);
            request.Method = "PROPFIND";
            request.Headers.Add("Depth", pDepth.ToString());
            request.ContentType = "text/xml; charset=\"utf-8\"";
            if (pCache != null)
                request.Credentials = pCache;
            byte[] body = Encoding.UTF8.GetBytes(m_propfind);
            request.ContentLength = body.Length;
            using (Stream stream = request.GetRequestStream())
                stream.Write(body, 0, body.Length);

            XmlDocument multistatus = new XmlDocument();
            multistatus.XmlResolver = null;
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (Stream stream = response.GetResponseStream())
                multistatus.Load(stream);
            XmlNamespaceManager mgr = new XmlNamespaceManager(multistatus.NameTable);
            mgr.AddNamespace("D", "DAV:");

            pSelf = null;
            List<FileExplorerEntry> entries = new List<FileExplorerEntry>();
            foreach (XmlNode response in multistatus.SelectNodes("/D:multistatus/D:response", mgr))
            {
                Uri url = new Uri(address, response.SelectSingleNode("D:href", mgr).InnerText);
                FileExplorerEntry entry = new FileExplorerEntry();
                entry.Url = url.AbsoluteUri;
                entry.Name = Uri.UnescapeDataString(Commons.GetFilenamefromHyperlink(url.AbsolutePath));
                entry.IsFolder = response.SelectSingleNode("D:propstat/D:prop/D:resourcetype/D:collection", mgr) != null;
                entry.Created = PropertyText(response, "D:creationdate", mgr);
                entry.Modified = PropertyText(response, "D:getlastmodified", mgr);
                entry.Size = PropertyText(response, "D:getcontentlength", mgr);
                if (url.AbsolutePath.TrimEnd('/') == address.AbsolutePath.TrimEnd('/'))
                {
                    entry.Url = pAddress;
                    pSelf = entry;
                }
                else
                    entries.Add(entry);
            }
            return entries;
        }

        private static string PropertyText(XmlNode pResponse, string pName, XmlNamespaceManager pMgr)
        {
            XmlNode node = pResponse.SelectSingleNode("D:propstat/D:prop/" + pName, pMgr);
            return node == null ? "" : node.InnerText;
        }
    }
}
