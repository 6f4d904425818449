#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections;
using System.Text;
using System.Xml;
using System.Security;
using DraraVan.Columns;
using DraraVan.Data;
using DraraVan.Utilities;
using DraraVan.Utilities.Exceptions;
using DraraVan.WSSLists;
using System.Web;
#endregion

namespace DraraVan.Connectors
{
    public class Item : BaseConnector
    {
        #region constants

        private const string cCanContainSubItems = "CanContainSubItems";
        private const string cDescriptionRtf = "DescriptionRtf";
        private const string cDescriptionXHtml = "DescriptionXHtml";

        private const string cDisplayForm = "DispForm.aspx?ID=";
        private const string cEditForm = "EditForm.aspx?ID=";
        private const string cCreateForm = "NewForm.aspx?RootFolder=";

        public const string cPrefix = @"ows_";

        public const string cContentType = "ContentType";
        public const string cCTDocument = "Document";
        public const string cCTPicture = "Picture";

        #endregion

        #region events

        public event BaseConnector.DraraVanSharePointCallback ReadSubItemsCompleted;
        public event BaseConnector.DraraVanSharePointCallback UpdateItemCompleted;
        public event BaseConnector.DraraVanSharePointCallback DescriptionRtfUpdated;

        #endregion

        #region public fields

        private List<Item> mSubItems = new List<Item>();
        private bool mCanContainSubItems = false;
        private SortedList<string, string> mKeyValuePairs = new SortedList<string,string>();

        private string mDescriptionRtf = "";
        private string mDescriptionXHtml = "";
        
        #endregion

        #region public properties

        /// <summary>
        /// If the item represents a list, item, or file, cotainsSubItems is true.
        /// </summary>
        public bool CanContainSubItems
        {
            get { return mCanContainSubItems; }
        }

        public List<Item> SubItems
        {
            get { return mSubItems; }
        }

        public SortedList<string, BaseColumn> Schema
        {
            get
            {
                if (mContainer is List)
                {
                    List l = mContainer as List;
                    return l.Schema;
                }
                else if (mContainer is Item)
                {
                    Item i = mContainer as Item;
                    return i.Schema;
                }
                else
                {
                    return new SortedList<string, BaseColumn>();
                }
            }
        }

        public int ServerMinutesFromGMT
        {
            get
            {
                if (mContainer is List)
                {
                    List l = mContainer as List;
                    return l.ServerMinutesFromGMT;
                }
                else if (mContainer is Item)
                {
                    Item i = mContainer as Item;
                    return i.ServerMinutesFromGMT;
                }
                else
                {
                    return 0;
                }
            }
        }

        public SortedList<string, string> KeyValuePairs
        {
            get { return mKeyValuePairs; }
        }

        public string DescriptionRtf
        {
            get { return mDescriptionRtf; }
            set { mDescriptionRtf = value; }
        }

        public string DescriptionXHtml
        {
            get { return mDescriptionXHtml; }
            set { mDescriptionXHtml = value; }
        }

        /// <summary>
        /// If this is a list, then the display uri will be the address of the default view form.
        /// If this is an item, then the display uri will be the address of the edit form.
        /// </summary>
        public override Uri DisplayUri
        {
            get
            {
                if (mContainer is List)
                {
                    return new Uri(mContainer.DisplayUri, cDisplayForm + mID);
                }
                else if (mContainer is Item)
                {
                    return mContainer.DisplayUri;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// If this is a list, then the edit uri will be the address of the edit form.
        /// If this is an item, then the edit uri will be the address of the edit form of the parent.
        /// </summary>
        public override Uri EditUri
        {
            get
            {
                if (mContainer is List)
                {
                    return new Uri(mContainer.DisplayUri, cEditForm + mID);
                }
                else if (mContainer is Item)
                {
                    return mContainer.EditUri;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Provides a one-stop way to find the URI of a file's content.
        /// This property will throw an exception when an item is not of 
        /// content type Document or Picture.
        /// </summary>
        public Uri FileUri
        {
            get
            {
                return new Uri(mUri, @"/" + this.FileReference);
            }
        }

        public Uri ThumbnailUri
        {
            get
            {
                string s = FileReference;

                int i = s.LastIndexOf('/');

                if (i == -1) return null;

                string fn = s.Substring(i + 1);

                int j = fn.LastIndexOf('.');

                if (j == -1) return null;

                fn = fn.Substring(0, j) + @"_" + fn.Substring(j + 1) + @".jpg";

                Uri u = null;

                try
                {
                    u = new Uri(mUri, @"/" + this.ParentFileReference + @"/_t/" + fn);
                }
                catch (Exception ex)
                {
                    mActivityReporter.Message = ex.Message;
                    Logger.LogException(ex);
                }

                return u;
            }
        }

        public string FileExtension
        {
            get
            {
                return DocumentData.GetFileExtension(this);
            }
        }
        
        /// <summary>
        /// Provides the file name without extension. This property will 
        /// throw an exception if an item is not of content type Document or 
        /// Picture.
        /// </summary>
        public string FileName
        {
            get
            {
                return DocumentData.GetFileName(this);
            }
        }

        /// <summary>
        /// Provides the complete file reference in the form 
        /// "WSSDocumentLibrary/filename.ext". This property will throw an exception
        /// when an item is not of content type Document or Picture.
        /// The file reference reported by WSS is relativeto the resource's physical
        /// location, but the BaseUri passed to the constructor may specify any
        /// resource anywhere on the server. For example if the file resided as:
        /// http://server/sites/mysite/WSSDocumentLibrary0/filename.ext, and the 
        /// BaseUri passed was http://server/sites/mysite/WSSDocumentLibrary1, we
        /// would want to use the url to the real file.
        /// </summary>
        public string FileReference
        {
            get
            {
                return DocumentData.GetFileReference(this);
            }
        }

        public string ParentFileReference
        {
            get
            {
                return DocumentData.GetParentFileReference(this);
            }
        }

        public string ContentType
        {
            get
            {
                if (mKeyValuePairs.ContainsKey(cContentType))
                {
                    return mKeyValuePairs[cContentType];
                }
                else
                {
                    return "";
                }
            }
        }
        
        #endregion

        #region construction and initializing

        /// <summary>
        /// Creates and initializes the data in this item from lower-level data.
        /// </summary>
        /// <param name="activityReporter"></param>
        /// <param name="container"></param>
        public Item(IActivityReporter activityReporter, BaseConnector container) 
            : base(activityReporter, container)
        {
        }
        
        /// <summary>
        /// Creates and initializes the data in this item from values available
        /// using the specified xml node.
        /// </summary>
        /// <param name="activityReporter"></param>
        /// <param name="container"></param>
        /// <param name="node"></param>
        public Item(IActivityReporter activityReporter, BaseConnector container, XmlNode node)
            : base(activityReporter, container, node)
        {
            if (node.Name.Equals("z:row"))
            {
                build(node.Attributes);
            }
            else
            {
                build(node);
            }

        }

        /// <summary>
        /// Used to create an item on a list with a specific item id
        /// </summary>
        /// <param name="activityReporter"></param>
        /// <param name="container"></param>
        /// <param name="id"></param>
        public Item(IActivityReporter activityReporter, BaseConnector container, string id)
            : base(activityReporter, container, id)
        {
        }

        /// <summary>
        /// Used to create an item on a list with a specific item id
        /// </summary>
        /// <param name="activityReporter"></param>
        /// <param name="container"></param>
        /// <param name="keyValuePairs"></param>
        public Item(IActivityReporter activityReporter, BaseConnector container, SortedList<string, string> keyValuePairs)
            : base(activityReporter, container)
        {
            mKeyValuePairs = keyValuePairs;
            build(mKeyValuePairs);
        }

        public Item(IActivityReporter activityReporter, BaseConnector container, SortedList<BaseColumn, object> keyValuePairs)
            : base(activityReporter, container)
        {
            foreach (KeyValuePair<BaseColumn, object> kvp in keyValuePairs)
            {
                this.mKeyValuePairs[kvp.Key.Name] = kvp.Value.ToString();
            }

            build(mKeyValuePairs);
        }

        protected override void build(XmlNode node)
        {
            base.build(node);

            XmlNode n1 = node.FirstChild;

            if (n1 != null)
            {
                XmlAttributeCollection xAC0 = n1.Attributes;

                XmlNode aC0 = xAC0.GetNamedItem(cCanContainSubItems);
                mCanContainSubItems = (aC0 != null
                                        && aC0.Value == bool.TrueString);

                XmlNode aD0 = xAC0.GetNamedItem(cDescriptionRtf);
                mDescriptionRtf = (aD0 == null ? "" : aD0.Value);

                XmlNode aD1 = xAC0.GetNamedItem(cDescriptionXHtml);
                mDescriptionXHtml = (aD1 == null ? "" : aD1.Value);

                XmlNode n2 = n1.FirstChild;

                if (n2 != null)
                {
                    build(n2.Attributes);
                }
            }
        }

        private void build(XmlAttributeCollection attributes)
        {
            Logger.EnteringMethod();

            if (attributes == null)
            {
                Logger.LogError("attributes == null");
                Logger.ExitingMethod();
                return;
            }

            string key;
            foreach (XmlAttribute a10 in attributes)
            {
                key = a10.Name;

                if ( key.StartsWith( cPrefix ) )
                {
                    key = key.Substring( cPrefix.Length );
                }

#if DEBUG
                if (mKeyValuePairs.ContainsKey(key))
                {
                    Logger.LogMessage(key + "=" + mKeyValuePairs[key]);
                }
#endif
                mKeyValuePairs[key] = a10.Value;
            }

            build(mKeyValuePairs);
        }

        /// <summary>
        /// Gets rid of the HTML coding so all we have is text.
        /// </summary>
        private void decodeHTMLEntities()
        {
            // decode display name of html
            if (mKeyValuePairs.ContainsKey(cName))
            {
                mDisplayName = HttpUtility.HtmlDecode(mKeyValuePairs[cName]);
                mKeyValuePairs[cName] = mDisplayName;
            }
            // decode display name of html
            if (mKeyValuePairs.ContainsKey("BaseName"))
            {
                mDisplayName = HttpUtility.HtmlDecode(mKeyValuePairs["BaseName"]);
                mKeyValuePairs["BaseName"] = mDisplayName;
            }
        }

        /// <summary>
        /// Strips out HTML from all Multiple Text fields.
        /// </summary>
        private void stripHTMLFields()
        {
            foreach (KeyValuePair<string, BaseColumn> kvp in Schema)
            {
                if (kvp.Value is MultipleText
                    && mKeyValuePairs.ContainsKey(kvp.Key))
                {
                    string oldValue = mKeyValuePairs[kvp.Key];

                    string newValue = stripHTML(oldValue);

                    mKeyValuePairs[kvp.Key] = newValue;
                }
            }
        }

        private void build(SortedList<string, string> keyValuePairs)
        {
            // Do this first because we want these values to 
            // take precedence over generic names, like Title.
            // For example, Author and Blog lists both have a Title
            // field we want to overwrite with "Body".
            decodeHTMLEntities();

            if (mKeyValuePairs.ContainsKey(cID))
            {
                mID = mKeyValuePairs[cID];
            }

            if (mKeyValuePairs.ContainsKey(cCreatedOn))
            {
                if (DateTime.TryParse(mKeyValuePairs[cCreatedOn], out mCreatedOn))
                {
                    if (Container is List)
                    {
                        mCreatedOn = mCreatedOn.AddMinutes((Container as List).ServerClientOffsetMinutes);
                    }
                }
            }

            if (mKeyValuePairs.ContainsKey(cCreatedBy))
            {
                mCreatedBy = DraraVan.Utilities.SharePoint.ParseSPMemberToDisplayName(mKeyValuePairs[cCreatedBy]);
            }

            if (mKeyValuePairs.ContainsKey(cModifiedOn))
            {
                if (DateTime.TryParse(mKeyValuePairs[cModifiedOn], out mModifiedOn))
                {
                    if (Container is List)
                    {
                        mModifiedOn = mModifiedOn.AddMinutes((Container as List).ServerClientOffsetMinutes);
                    }
                }
            }

            if (mKeyValuePairs.ContainsKey(cModifiedBy))
            {
                mModifiedBy = DraraVan.Utilities.SharePoint.ParseSPMemberToDisplayName(mKeyValuePairs[cModifiedBy]);
            }

            if (mKeyValuePairs.ContainsKey(cName))
            {
                mDisplayName = mKeyValuePairs[cName];
            }

            if (mKeyValuePairs.ContainsKey(@"BaseName"))
            {
                mDisplayName = mKeyValuePairs[@"BaseName"];
            }

            // NOTE: The subject field overrides the name ... this is a limitation
            // of the assumptions we make between list types. Our abstraction will
            // need to get smarter. For example, the Email list via WSS doesn't
            // return a Name field, and it has a Subject field, which is more meaningful.
            // This logic may change if we come to trust field names less than intuitions
            // about UI.
            if (mKeyValuePairs.ContainsKey(@"Subject"))
            {
                mDisplayName = mKeyValuePairs[@"Subject"];
            }

            // NOTE: In the case of documents and pictures, the ows_Title field
            // doesn't seem to be relied upon by the WSS UI. If we rely on it > nulls.
            if (this.ContentType != cCTDocument
                && this.ContentType != cCTPicture
                && mKeyValuePairs.ContainsKey(cTitle))
            {
                mDisplayName = mKeyValuePairs[cTitle];
            }

            // Description.
            if (mKeyValuePairs.ContainsKey(cDescription))
            {
                mDescription = mKeyValuePairs[cDescription];
            }

            // Some lists name this Body instead of description.
            if (mKeyValuePairs.ContainsKey(@"Body"))
            {
                mDescription = mKeyValuePairs[@"Body"];
            }

            // Can it contain sub-items?
            if (mKeyValuePairs.ContainsKey(cFSObjType))
            {
                mCanContainSubItems = mKeyValuePairs[cFSObjType].EndsWith(@"1");
            }

            stripHTMLFields();

            Logger.ExitingMethod();
        }

        #endregion
        
        #region create SOAP packages

        private void beginPackage(string viewID, StringBuilder sb, string path, string method, string id, int counter)
        {
            sb.Append( "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" );

            if (path != null && path.Length > 0)
            {
              sb.AppendFormat( "<Batch OnError=\"Continue\" PreCalc=\"TRUE\" ListVersion=\"0\" ViewName=\"{0}\" RootFolder=\"{1}\">", SecurityElement.Escape(viewID), SecurityElement.Escape(path));
            }
            else
            {
                sb.AppendFormat("<Batch OnError=\"Continue\" PreCalc=\"TRUE\" ListVersion=\"0\" ViewName=\"{0}\">", SecurityElement.Escape(viewID));
            }
            
            sb.AppendFormat( "<Method ID=\"{0}\" Cmd=\"{1}\">", counter.ToString(), SecurityElement.Escape(method) );

            sb.AppendFormat( "<Field Name=\"{0}\">{1}</Field>", cID, SecurityElement.Escape(id) );
        }

        private void beginCreatePackage(string viewID, StringBuilder sb, string path, int counter)
        {
            beginPackage(viewID, sb, path, "New", "New", counter);
        }

        private void beginUpdatePackage(string viewID, StringBuilder sb, string path, int counter)
        {
            beginPackage(viewID, sb, path, "Update", this.ID, counter);
        }

        private void endPackage(StringBuilder sb)
        {
            sb.Append( "</Method>" );

            sb.Append( "</Batch>" );
        }

        private bool addColumn(StringBuilder sb, BaseColumn bc, object theValue)
        {
            string value1 = "";

            if (mKeyValuePairs.ContainsKey(bc.Name))
            {
                value1 = mKeyValuePairs[bc.Name];
            }

            string value2 = bc.GetServerValue(theValue);
            
            if (value1 != value2)
            {
                sb.AppendFormat("<Field Name=\"{0}\">{1}</Field>", SecurityElement.Escape(bc.Name), SecurityElement.Escape(value2));
            
                return true;
            }

            return false;
        }

        #endregion

        #region service requests

        private void update(XmlNode package)
        {
            Lists wsl = new Lists();
            setAuthentication(wsl);
            wsl.Url = generateURL(mUri, cWSSListsASMX);
            wsl.Proxy = generateProxy();
            wsl.UpdateListItemsCompleted += new UpdateListItemsCompletedEventHandler(callback_UpdateListItemsCompleted);

            try
            {
                wsl.UpdateListItemsAsync(this.DynamicContainerID, package, getItemAsyncID());
            }
            catch (System.Net.WebException wex)
            {
                Logger.LogException(wex);
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);
            }
            finally
            {
                if (wsl != null)
                {
                    wsl.Dispose();
                    wsl = null;
                }
            }
        }

        #endregion

        #region process responses

        private void parseGetListItemsResult(XmlNode n)
        {
            Logger.EnteringMethod();

            List<XmlNode> rows = getRows(n);

            mSubItems.Clear();

            Item li;

            foreach (XmlNode s in rows)
            {
                li = new Item(mActivityReporter, this.mContainer, s);

                mSubItems.Add(li);
            }

            Logger.ExitingMethod();
        }

        private void parseUpdateListItemsResult(XmlNode n)
        {
            Logger.EnteringMethod();

            List<XmlNode> rows = getRows(n);

            if (rows.Count > 0)
            {
                build(rows[0].Attributes);
            }

            Logger.ExitingMethod();
        }

        private void callback_GetListItemsCompleted(object sender, GetListItemsCompletedEventArgs e)
        {
            try
            {
                parseGetListItemsResult(e.Result);
            }
            catch (Exception ex)
            {
                mSuccess = false;

                Logger.LogException(ex);

                if (ex.InnerException != null)
                {
                    Logger.LogException(ex.InnerException);
                }
            }

            if (ReadSubItemsCompleted != null)
            {
                ReadSubItemsCompleted(this);
            }
        }

        private void callback_UpdateListItemsCompleted(object sender, UpdateListItemsCompletedEventArgs e)
        {
            try
            {
                parseUpdateListItemsResult(e.Result);
            }
            catch (Exception ex)
            {
                mSuccess = false;

                Logger.LogException(ex);

                if (ex.InnerException != null)
                {
                    Logger.LogException(ex.InnerException);
                }
            }

            if (UpdateItemCompleted != null)
            {
                UpdateItemCompleted(this);
            }
        }

        #endregion

        #region other public methods

        /// <summary>
        /// Returns the value of a specific attribute.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <returns></returns>
        public string GetAttributeValue(string attributeName)
        {
            if (mKeyValuePairs.ContainsKey(attributeName))
            {
                return mKeyValuePairs[attributeName];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the value of a specific attribute.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <returns></returns>
        public DateTime GetAttributeValueAsDateTime(string attributeName)
        {
            if (mKeyValuePairs.ContainsKey(attributeName))
            {
                return Conversions.ToDateTime(mKeyValuePairs[attributeName]);
            }
            else
            {
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Returns the value of a specific attribute.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <returns></returns>
        public double GetAttributeAsDouble(string attributeName)
        {
            if (mKeyValuePairs.ContainsKey(attributeName))
            {
                return Conversions.ToDouble(mKeyValuePairs[attributeName]);
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Sets the value of a specified attribute.
        /// If an attribute does not already exist
        /// it will be created.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <param name="attributeValue">Attribute value</param>
        public void SetAttribute(string attributeName, string attributeValue)
        {
            if (Schema.ContainsKey(attributeName))
            {
                BaseColumn col = Schema[attributeName];

                if (!col.Pass(attributeValue))
                {
                    throw new SchemaException(col, attributeValue);
                }
            }

            mKeyValuePairs[attributeName] = attributeValue;
        }

        /// <summary>
        /// Sets the value of a specified attribute.
        /// If an attribute does not already exist
        /// it will be created.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <param name="attributeValue">Attribute value</param>
        public void SetAttribute(string attributeName, DateTime attributeValue)
        {
            mKeyValuePairs[attributeName] = attributeValue.ToString();
        }

        /// <summary>
        /// Sets the value of a specified attribute.
        /// If an attribute does not already exist
        /// it will be created.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <param name="attributeValue">Attribute value</param>
        public void SetAttribute(string attributeName, double attributeValue)
        {
            mKeyValuePairs[attributeName] = attributeValue.ToString();
        }

        /// <summary>
        /// Determines if the value of any attribute which 
        /// supports string content (MultipleText, 
        /// PlainText, RichText, Text) contains the specified
        /// keyword.
        /// If the item does not have a defined schema then 
        /// all values are searched.
        /// </summary>
        /// <param name="keyword">
        /// Single word keyword to find within the values
        /// of the item
        /// </param>
        /// <returns></returns>
        public bool IncludesKeyword(string keyword)
        {
            bool found = false;

            if (Schema != null
                && Schema.Count > 0)
            {
                foreach (KeyValuePair<string, BaseColumn> kvp in Schema)
                {
                    if (kvp.Value.IsText
                        && mKeyValuePairs.ContainsKey(kvp.Key)
                        && mKeyValuePairs[kvp.Key].Contains(keyword))
                    {
                        found = true;
                        break;
                    }
                }
            }
            else
            {
                // Just check all the values. note that attributes can be added in 
                // the client that will not necessarily be know to the server, and
                // those additions when on the server will not necessarily be quickly
                // reloaded in the client, so we do the search ourselves instead of toss
                // it to the server.
                
                foreach (KeyValuePair<string, string> kvp in mKeyValuePairs)
                {
                    if (kvp.Value.Contains(keyword))
                    {
                        found = true;
                        break;
                    }
                }
            }

            return found;
        }

        /// <summary>
        /// Takes a string that may contain HTML code and returns
        /// only the content which is not within HTML tags.
        /// </summary>
        /// <param name="s">String possibly containing HTML</param>
        /// <returns>String not containing HTML</returns>
        private string stripHTML( string s )
        {
            bool insideHtmlTag = false;

            StringBuilder sb = new StringBuilder();

            char ch;

            foreach ( char c in s )
            {
                ch = c;

                if ( ch == '<' )
                {
                    insideHtmlTag = true;
                }
                else if ( ch == '>' )
                {
                    insideHtmlTag = false;
                }
                else if ( ! insideHtmlTag )
                {
                    sb.Append( ch );
                }
            }

            return sb.ToString();
        }

        private HTMLToRTFConverter.DraraVanConverterCallback mConverterCallbackHandler;

        /// <summary>
        /// Converts this item's Description field to RTF format.
        /// The raised event DescriptionRtfUpdated indicates
        /// conversion has happened.
        /// </summary>
        public void ConvertDescriptionToDescriptionRtf()
        {
            if (mDescription != null && mDescription.Length > 0)
            {
                HTMLToRTFConverter conv = new HTMLToRTFConverter();

                if (mConverterCallbackHandler == null)
                {
                    mConverterCallbackHandler = new HTMLToRTFConverter.DraraVanConverterCallback(converter_HtmlConverted);
                }

                ((HTMLToRTFConverter)conv).HtmlConverted += mConverterCallbackHandler;

                ((HTMLToRTFConverter)conv).Convert(mDescription);
            }
            else
            {
                if (DescriptionRtfUpdated != null)
                {
                    DescriptionRtfUpdated(this);
                }
            }
        }

        void converter_HtmlConverted(HTMLToRTFConverter sender, string rtf)
        {
            sender.HtmlConverted -= mConverterCallbackHandler;

            if (rtf != null && rtf.Length > 0)
            {
                mDescriptionRtf = rtf;
            }

            if (DescriptionRtfUpdated != null)
            {
                DescriptionRtfUpdated(this);
            }
        }

        public Item FindItem(string id)
        {
            if (ID == id) return this;

            Item subItem = null;

            foreach (Item i in mSubItems)
            {
                subItem = i.FindItem(id);

                if (subItem != null) return subItem;
            }

            return subItem;
        }

        #endregion

        #region primary public methods

        /// <summary>
        /// Creates an item on the list using the specified schema for the item.
        /// </summary>
        /// <param name="viewID">
        /// GUID of the view which defines the source of data for the new item.
        /// The other option is to use the path argument and none of the schema.
        /// </param>
        /// <param name="path">
        /// Path to where the item is to be created. The other option is to use the 
        /// viewID and none of the schema.
        /// </param>
        /// <param name="data">
        /// The data to be put into the new item.
        /// </param>
        /// <returns></returns>
        public bool Create(string viewID, string path, SortedList<BaseColumn, object> data)
        {
            mSuccess = true;
            mCancelled = false;

            if (viewID == null)
            {
                viewID = "";
                
                if (mContainer is List)
                {
                    List l = mContainer as List;

                    if (l.DefaultView != null)
                    {
                        viewID = l.DefaultView.ID;
                    } 
                }
            }

            if (data == null)
            {
                mSuccess = false;
                this.Message = "Data list is null";
                return mSuccess;
            }

            if (data.Count == 0)
            {
                return true;
            }

            StringBuilder sb = new StringBuilder();

            beginCreatePackage(viewID, sb, path, 1);

            foreach (KeyValuePair<BaseColumn, object> kvp in data)
            {
                addColumn(sb, kvp.Key, kvp.Value);
            }

            endPackage(sb);

            {
                XmlNode package = buildPackage(sb);

                update(package); // async
            }

            return true;
        }

        /// <summary>
        /// Creates an instance of an item on a list or library using the 
        /// values specified in the collection.
        /// </summary>
        /// <param name="viewID">
        /// The GUID of the view that is to be the source of where the list or 
        /// library gets it's data.
        /// </param>
        /// <param name="path">
        /// The path to the folder in which this item is to be created.
        /// </param>
        /// <param name="data">
        /// The sorted list of data used to populate the columns of the item.
        /// </param>
        /// <returns></returns>
        public bool Create(string viewID, string path, SortedList<string, object> data)
        {
            mSuccess = true;
            mCancelled = false;

            if (Schema == null || Schema.Count == 0)
            {
                mSuccess = false;
                Message = "Schema required for create";
                return mSuccess;
            }

            if (data == null)
            {
                mSuccess = false;
                this.Message = "Data list is null";
                return mSuccess;
            }

            if (data.Count == 0)
            {
                return true;
            }

            SortedList<BaseColumn, object> sal = new SortedList<BaseColumn, object>();

            foreach (KeyValuePair<string, object> kvp in data)
            {
                if (Schema.ContainsKey(kvp.Key))
                {
                    sal[Schema[kvp.Key]] = kvp.Value;
                }
            }

            return Create(viewID, path, sal);
        }

        /// <summary>
        /// Updates the item based on the schema.
        /// </summary>
        /// <param name="viewID">
        /// GUID of the view which defines the source of data for the item.
        /// </param>
        /// <param name="data">
        /// The data to be put into the item.
        /// </param>
        /// <returns></returns>
        public bool Write(string viewID, SortedList<BaseColumn, object> data)
        {
            mSuccess = true;
            mCancelled = false;

            if (viewID == null)
            {
                viewID = "";

                if (mContainer is List)
                {
                    List l = mContainer as List;

                    if (l.DefaultView != null)
                    {
                        viewID = l.DefaultView.ID;
                    }
                }
            }

            if (data == null)
            {
                mSuccess = false;
                this.Message = "Data list is null";
                return mSuccess;
            }

            if (data.Count == 0)
            {
                return true;
            }

            bool changesMade = false;

            StringBuilder sb = new StringBuilder();

            beginUpdatePackage(viewID, sb, null, 1);

            foreach (KeyValuePair<BaseColumn, object> kvp in data)
            {
                if (addColumn(sb, kvp.Key, kvp.Value))
                    changesMade = true;
            }

            endPackage(sb);

            {
                XmlNode package = buildPackage(sb);

                if (changesMade)
                {
                    update(package); // async
                }
                else
                {
                    mCancelled = true;
                }
            }

            return true;
        }

        /// <summary>
        /// Writes changes to the item using field names in the schema.
        /// </summary>
        /// <param name="viewID">
        /// GUID of the view which defines the source of data for the item.
        /// </param>
        /// <param name="data">
        /// The data to be put into the new item.
        /// </param>
        /// <returns></returns>
        public bool Write(string viewID, SortedList<string, object> data)
        {
            mSuccess = true;
            mCancelled = false;

            if (Schema == null || Schema.Count == 0)
            {
                mSuccess = false;
                Message = "Schema required for update";
                return mSuccess;
            }

            if (data == null)
            {
                mSuccess = false;
                this.Message = "Data list is null";
                return mSuccess;
            }

            if (data.Count == 0)
            {
                return true;
            }

            SortedList<BaseColumn, object> sal = new SortedList<BaseColumn, object>();

            foreach (KeyValuePair<string, object> kvp in data)
            {
                if (Schema.ContainsKey(kvp.Key))
                {
                    sal[Schema[kvp.Key]] = kvp.Value;
                }
            }

            return Write(viewID, sal);
        }

        /// <summary>
        /// Returns lists contained within a given list, and returns
        /// the files contained within a given folder in a library.
        /// </summary>
        /// <returns></returns>
        public bool ReadSubItems()
        {
            mSuccess = true;

            return readSubItems("", "", "", "");
        }

        /// <summary>
        /// Returns items limited to those visible in a given view and
        /// which are contained directly within the root of a given list or
        /// library.
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        public bool ReadSubItems(View view)
        {
            mSuccess = true;

            return readSubItems("", "", "", "");
        }

        /// <summary>
        /// Returns items limited to those visible in a given view and
        /// which are contained directly within the root of a given list or
        /// library.
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        public bool ReadSubItems(Query query)
        {
            mSuccess = true;

            return readSubItems("", "", "", "");
        }

        #endregion

        #region support methods

        protected XmlNode generateQueryOptionsNode()
        {
            string folder = "";

            string s = this.FileReference;

            if (s != null && s.Length > 0)
            {
                folder = @"<Folder>" + SecurityElement.Escape(s) + @"</Folder>";
            }

            return generateNode("QueryOptions", folder);
        }

        private bool readSubItems(string viewID,
                                   string query,
                                   string viewFields,
                                   string queryOptions)
        {
            Message = "read Sub Items";

            Lists wsl = new Lists();
            setAuthentication(wsl);
            wsl.Url = generateURL(mUri, cWSSListsASMX);
            wsl.Proxy = generateProxy();
            wsl.GetListItemsCompleted += new GetListItemsCompletedEventHandler(callback_GetListItemsCompleted);

            try
            {
                wsl.GetListItemsAsync(
                    this.DynamicContainerID,
                    viewID == null ? "" : viewID,
                    generateNode("Query", query),
                    generateNode("ViewFields", viewFields),
                    "10000", // RowLimit
                    generateQueryOptionsNode(),
                    "", // webID
                    getItemAsyncID());
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);

                if (ex.InnerException != null)
                {
                    Logger.LogException(ex.InnerException);
                }

                mSuccess = false;
            }
            finally
            {
                if (wsl != null)
                {
                    wsl.Dispose();
                    wsl = null;
                }
            }

            return mSuccess;
        }

        protected override void toXml(XmlTextWriter w)
        {
            base.toXml(w);

            w.WriteStartElement("ItemConnector");

            w.WriteAttributeString(
                cCanContainSubItems,
                mCanContainSubItems.ToString());
            w.WriteAttributeString(cDescriptionRtf, mDescriptionRtf);
            w.WriteAttributeString(cDescriptionXHtml, mDescriptionXHtml);

            w.WriteStartElement("SharePoint");

            foreach (KeyValuePair<string, string> kvp in mKeyValuePairs)
            {
                w.WriteAttributeString(kvp.Key, kvp.Value);
            }

            w.WriteEndElement();

            w.WriteEndElement();
        }

        public override string ToString()
        {
            return mDisplayName;
        }

        #endregion
    }
}
