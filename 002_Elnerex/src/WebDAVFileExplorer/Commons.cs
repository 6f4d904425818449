using System;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using Elnerex.MindManager.Interop;
using System.Resources;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// Static helpers shared by the add-in for the attribute namespace, topic attributes, size and
    /// date formatting, hyperlink parsing and resource lookup.
    /// </summary>
    class Commons
    {
        #region FileExplorer custom property Names
        internal static string FEBT_URI = "http://elnerex.com/2007/WebDAV/FileExplorer";

        /// <summary>
        /// Walks up from the topic to the nearest ancestor carrying the FEBT_URI namespace and
        /// returns its "Type" value. There is no root check, so the topic or one of its ancestors
        /// must carry the namespace.
        /// </summary>
        internal static string GetFetchType(Topic aTopic)
        {
            Topic ParentHFETopic = aTopic;

            // is there an uninterupted path between this topic and the FEBT?
            while (!ParentHFETopic.get_HasAttributesNamespace(FEBT_URI))
                ParentHFETopic = ParentHFETopic.ParentTopic;
            return ParentHFETopic.GetAttributes(FEBT_URI).GetAttributeValue("Type");
        }

        internal static void DeletSubTopics(Topic pTopic)
        {
            Topic tp;
            while ((tp = pTopic.AllSubTopics.Cast<Topic>().FirstOrDefault()) != null)
                tp.Delete();
        }

        internal static void MakeFileExplorerBTopic(ref Topic pTopic)
        {
            if (pTopic.get_HasAttributesNamespace(Commons.FEBT_URI))
                return;

            // Writing any value creates the namespace, so after this call the topic counts as a
            // File Explorer topic for IsFileExplorerBusinessTopic and GetFetchType.
            pTopic.GetAttributes(Commons.FEBT_URI).SetAttributeValue("IsFileExplorerTopic", "Y");
        }

        internal static bool FileExists(string pPath)
        {
            // This checks for a directory, not a file: a path that names an existing file returns
            // false.
            DirectoryInfo dInfo = new DirectoryInfo(pPath);
            if (dInfo.Exists)
                return true;
            else
                return false;
        }

        internal static void SetFetchType(ref Topic pTopic, string pFetchType)
        {
            pTopic.GetAttributes(Commons.FEBT_URI).SetAttributeValue("Type", pFetchType);
        }

        internal static string FEBTFoldervariation_URI = "elnerex.com/2007/WebDAV/FileExplorer/FolderVariation";
        internal static string FEBTFilervariation_URI = "elnerex.com/2007/WebDAV/FileExplorer/FileVariation";
        internal static MmDirectory MMDIRECTORY_MYMAPS = MmDirectory.mmDirectoryMyMaps;
        #endregion

        #region ResourceString
        static ResourceManager resource;

        public static ResourceManager ResourceObject
        {
            get { return resource; }
            set { resource = value; }
        }

        /// <summary>
        /// Gets the String value for the String Resource Name
        /// </summary>
        /// <param name="pStringName">String Resource Name</param>
        /// <returns>Value of the String</returns>
        internal static string GetResourceString(string pStringName)
        {
            // ResourceObject must be assigned before any formatting or property definition runs,
            // or this dereferences null.
            return resource.GetString(pStringName);
        }

        #endregion

        /// <summary>
        /// Verifies if the Selected topic is a Business Topic of recognized type
        /// </summary>
        /// <param name="pTopic">is the selected topic.</param>
        /// <returns>
        /// true if Selected topic is Business Topic of recognized type
        /// </returns>
        internal static bool IsFileExplorerBusinessTopic(Topic pTopic)
        {
            if (pTopic.get_HasAttributesNamespace(FEBT_URI))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Gets the File Size in KB
        /// </summary>
        /// <param name="psize">String size of file</param>
        /// <returns>string field with KB tagged</returns>
        internal static string GetFileSizeinKB(string psize)
        {
            // An empty size is shown as zero kilobytes rather than falling through to the parse.
            if (psize == "" || psize == string.Empty)
                return "0 " + Commons.GetResourceString("KiloByte");
            try
            {

                // Non-numeric text or values beyond Int32 throw and reach the catch, which echoes
                // the raw text with no space before the unit.
                int size = Convert.ToInt32(psize);
                if (size == 0)
                    return "0  " + Commons.GetResourceString("KiloByte");
                else
                    if (size == 1024)
                        return Math.Round((decimal)size / 1024, 1, MidpointRounding.AwayFromZero) + " " + Commons.GetResourceString("KiloByte");
                    else
                        if (size > 1024 && size < 1048575)
                        {
                            decimal dresult = RoundKB(size);
                            return dresult.ToString() + " " + Commons.GetResourceString("KiloByte");
                        }
                        else
                            if (size >= 1048575)
                            {
                                decimal dresult = RoundMB(size);
                                return dresult.ToString() + " " + Commons.GetResourceString("MegaByte");
                            }

                            else
                                return size + " " + Commons.GetResourceString("Bytes");
            }
            catch
            {
                // The resource lookup here can throw too if no ResourceManager has been assigned.
                return psize + Commons.GetResourceString("Bytes");
            }

        }

        /// <summary>
        /// Standard Round function does automatic rounding to tens. For certain calculation of Mb's, we don't want it to be rounded to tens.
        /// </summary>
        /// <param name="size">int size of file</param>
        /// <returns>decimal size of file</returns>
        internal static decimal RoundMB(int size)
        {
            // Float precision is enough for one decimal place. For example, 1572864 / 1048576 =
            // 1.5, shown as "1.5".
            float output = (float)size / 1048576;

            decimal left = Math.Truncate((decimal)output);

            // Byte10 is the fractional part of the megabyte value.
            float Byte10 = ((float)size / 1048576) - (float)Math.Truncate((double)(float)(Math.Floor((double)((float)size / 1048576))));
            // A small non-zero fraction forces the result up to the next tenth, so a size just
            // over a whole number never displays as that whole number. For example, 1049600 bytes
            // is about 1.001 MB and is shown as 1.1 MB.
            if (Byte10 > 0 && Byte10 < 0.009)
                return left + (decimal)0.1;

            else
            {
                return (decimal)Math.Round((double)output, 1, MidpointRounding.AwayFromZero);
            }
        }

        /// <summary>
        /// Standard Round function does automatic rounding to tens. For certain calculation of Kb's, we don't want it to be rounded to tens.
        /// </summary>
        /// <param name="size">int size of file</param>
        /// <returns>decimal size of file</returns>
        internal static decimal RoundKB(int size)
        {
            float output = (float)size / 1024;

            decimal left = Math.Truncate((decimal)output);
            // The same rule as RoundMB in kilobytes: 1025 bytes is about 1.001 KB and is shown as
            // 1.1 KB, while 1536 bytes is exactly 1.5 KB.
            float Byte10 = ((float)size / 1024) - (float)Math.Truncate((double)(float)(Math.Floor((decimal)size / 1024)));
            if (Byte10 > 0 && Byte10 < 0.009)
                return left + (decimal)0.1;

            else
            {
                return Math.Round((decimal)output, 1, MidpointRounding.AwayFromZero);
            }
        }


        /// <summary>
        /// Makes the topics read only
        /// </summary>
        /// <param name="pTopic">Selected topic</param>
        internal static void MakeTopicReadOnly(Topic pTopic)
        {
            XmlDocument docTopic = new XmlDocument();
            // Clearing the resolver stops the topic XML from pulling in external entities or DTDs
            // while it is parsed.
            docTopic.XmlResolver = null;
            docTopic.LoadXml(pTopic.Xml);
            XmlNamespaceManager mgr = new XmlNamespaceManager(docTopic.NameTable);
            mgr.AddNamespace("ap", "http://schemas.elnerex.com/MindManager/Application/2003");

            // This expects the topic XML root to be ap:Topic with an ap:Text child. Otherwise the
            // node is null and the next attribute calls throw.
            XmlNode docTopicnode = docTopic.SelectSingleNode("ap:Topic/ap:Text", mgr);
            XmlAttribute attribute = docTopic.CreateAttribute("ReadOnly");
            attribute.Value = "true";
            // Removing the attribute first keeps a single ReadOnly attribute when the topic was
            // already locked.
            docTopicnode.Attributes.RemoveNamedItem("ReadOnly");
            docTopicnode.Attributes.Append(attribute);
            // The change only takes effect once the edited XML is written back to the topic.
            pTopic.Xml = docTopic.OuterXml;

        }

        /// <summary>
        /// Checks for valid attributes of each topic
        /// </summary>
        /// <param name="pSelectedTopic">Selected topic</param>
        /// <returns>True if all the required attributes exists</returns>
        internal static bool VerifyFileExplorerAttributes(Topic pSelectedTopic)
        {
            try
            {
                // The "url" custom property is the reference. A missing property throws and the
                // method returns false.
                string FEURL = pSelectedTopic.DataContainer.CustomProperties.GetCustomPropertyValue("url").ToString();
                if (pSelectedTopic.HasHyperlink)
                {
                    if (FEURL == pSelectedTopic.Hyperlink.Address)
                        return true;

                    else
                    {
                        // A mismatched link is replaced by the stored URL. False then means the
                        // link was repaired or created, not that the topic is invalid.
                        pSelectedTopic.Hyperlink.Delete();
                        pSelectedTopic.CreateHyperlink(FEURL).Absolute = true;
                        return false;
                    }

                }
                else
                {
                    pSelectedTopic.CreateHyperlink(FEURL).Absolute = true;
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }

        }

        /// <summary>
        /// Checks for HTTP protocol in the prefix of the topic's hyperlink
        /// </summary>
        /// <param name="pHyperlink">topic's hyperlink</param>
        /// <returns>True if URL was HTTP</returns>
        internal static bool IsHTTPLink(string pHyperlink)
        {
            // This matches "http" anywhere in the text, not only as a prefix, and matches "https"
            // as well.
            if (pHyperlink.ToLower().IndexOf("http", 0) != -1)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Daylight saving time
        /// </summary>
        /// <param name="pTime">Time to be converted</param>
        /// <returns>string equivalent</returns>
        internal static string GetLocalDSTRelatedTime(DateTime pTime)
        {
            DateTime pNow = DateTime.Now;
            // This subtracts an hour when the time falls in daylight saving time but the current
            // moment does not. It does not add one in the opposite case.
            if (!pNow.IsDaylightSavingTime() && (pTime.IsDaylightSavingTime()))
                return pTime.ToShortDateString() + " " + pTime.AddHours(-1).ToShortTimeString();
            else
                return pTime.ToShortDateString() + " " + pTime.ToShortTimeString();
        }

        /// <summary>
        /// Get the Folder link from the substring of the entire hyperlink
        /// </summary>
        /// <param name="pHyperlink">Topic's Hyperlink</param>
        /// <returns></returns>
        internal static string GetFolderlinkfromHyperlink(string pHyperlink)
        {
            string FolderLink = pHyperlink.Substring(0, pHyperlink.LastIndexOf("/") + 1).Replace("%20", " ");
            return FolderLink.TrimEnd(new char[] { '/' });
        }

        /// <summary>
        /// Gets Datetime in String format
        /// </summary>
        /// <param name="timestring">date & time</param>
        /// <returns>string</returns>
        internal static string GetTimeString(string timestring)
        {
            string strtime;
            try
            {
                DateTime dtime = Convert.ToDateTime(timestring);
                // The time is shown in the current culture's short date and time formats.
                // Unparseable text is returned unchanged.
                strtime = dtime.ToShortDateString() + " " + Convert.ToDateTime(timestring).ToShortTimeString();
            }
            catch (Exception)
            {
                strtime = timestring;
            }
            return strtime;
        }

        /// <summary>
        /// Filename from the Hyperlink
        /// </summary>
        /// <param name="pHyperlink">topic's hyperlink</param>
        /// <returns>filename</returns>
        internal static string GetFilenamefromHyperlink(string pHyperlink)
        {
            if (pHyperlink.Substring(pHyperlink.Length - 1) == "/")
            {
                string strFilename = pHyperlink.Substring(0, pHyperlink.Length - 1);
                return strFilename.Substring(strFilename.LastIndexOf("/") + 1, strFilename.Length - strFilename.LastIndexOf("/") - 1);
            }
            return pHyperlink.Substring(pHyperlink.LastIndexOf("/") + 1, pHyperlink.Length - pHyperlink.LastIndexOf("/") - 1);
        }


    }
}
