// Stand-in for a SharePoint (WSS 3.0) server: the Lists, Views, Webs, UserGroup and Authentication SOAP services over sites held in memory.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;

namespace SharePointStub
{
    /// <summary>
    /// Serves the operations DraraVan's proxies call. The seed file is the store: Site elements
    /// (Url is the server-relative path, optional Auth="Forms") with Users, Groups, nested Sites
    /// and Lists; a List has Fields, Views and Items, and an Item holds its field values as
    /// attributes. Items written by UpdateListItems are kept and read back.
    /// </summary>
    public class SharePointServer
    {
        public const string cSoapNs = "http://schemas.microsoft.com/sharepoint/soap/";
        public const string cEnvelopeNs = "http://schemas.xmlsoap.org/soap/envelope/";
        public const string cCookieName = "FedAuth";
        private const string cRowsetNs = "xmlns:s=\"uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882\" xmlns:dt=\"uuid:C2F41010-65B3-11d1-A29F-00AA00C14882\" xmlns:rs=\"urn:schemas-microsoft-com:rowset\" xmlns:z=\"#RowsetSchema\"";

        private readonly XmlDocument mStore = new XmlDocument();
        private readonly Dictionary<string, XmlElement> mSessions = new Dictionary<string, XmlElement>();
        private HttpListener mListener;

        public string BaseUrl { get; private set; }

        public SharePointServer(string seedFile)
        {
            mStore.Load(seedFile);
        }

        public void Start(int port)
        {
            BaseUrl = "http://127.0.0.1:" + port + "/";
            mListener = new HttpListener();
            mListener.Prefixes.Add(BaseUrl);
            mListener.Start();
            mListener.BeginGetContext(onContext, null);
        }

        public void Stop()
        {
            mListener.Close();
        }

        private void onContext(IAsyncResult ar)
        {
            HttpListenerContext context;
            try
            {
                context = mListener.EndGetContext(ar);
                mListener.BeginGetContext(onContext, null);
            }
            catch (Exception)
            {
                return; // stopped
            }
            try
            {
                lock (mStore)
                    handle(context);
            }
            catch (Exception ex)
            {
                write(context.Response, 500, fault(ex.Message));
            }
        }

        private void handle(HttpListenerContext context)
        {
            string path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath);
            int i = path.IndexOf("/_vti_bin/", StringComparison.OrdinalIgnoreCase);
            XmlElement site = i == -1 ? null : findSite(path.Substring(0, i));
            // Only POST is answered here. A GET, such as a request for an .asmx help page or
            // ?wsdl, gets 404, while a real server's ASP.NET web services answer it.
            if (site == null || context.Request.HttpMethod != "POST")
            {
                write(context.Response, 404, "");
                return;
            }

            var request = new XmlDocument();
            request.Load(context.Request.InputStream);
            var body = request.GetElementsByTagName("Body", cEnvelopeNs)[0];
            var call = body.ChildNodes.OfType<XmlElement>().First();
            string op = call.LocalName;
            string service = path.Substring(i + "/_vti_bin/".Length).ToLower();

            XmlElement user = currentUser(context.Request, site);
            if (service == "authentication.asmx" && op == "Login")
            {
                string result = login(site, arg(call, "username"), arg(call, "password"), context.Response);
                write(context.Response, 200, envelope(op, result));
                return;
            }
            if (isForms(site) && user == null)
            {
                write(context.Response, 401, "");
                return;
            }

            string inner;
            switch (service + "/" + op)
            {
                case "lists.asmx/GetListCollection": inner = getListCollection(site); break;
                case "lists.asmx/GetList": inner = getList(site, findList(site, arg(call, "listName"))); break;
                case "lists.asmx/GetListItems": inner = getListItems(site, findList(site, arg(call, "listName")), call, user); break;
                case "lists.asmx/UpdateListItems": inner = updateListItems(site, findList(site, arg(call, "listName")), call, user); break;
                case "views.asmx/GetViewCollection": inner = getViewCollection(site, findList(site, arg(call, "listName"))); break;
                case "views.asmx/GetView": inner = findView(findList(site, arg(call, "listName")), arg(call, "viewName")).OuterXml; break;
                case "webs.asmx/GetWeb": inner = webNode(findSite(new Uri(arg(call, "webUrl")).AbsolutePath) ?? site, "Web"); break;
                case "webs.asmx/GetWebCollection": inner = "<Webs>" + string.Concat(children(site, "Site").Select(s => webNode(s, "Web"))) + "</Webs>"; break;
                case "usergroup.asmx/GetAllUserCollectionFromWeb": inner = wrap(op, "Users", users(site).Select(u => u.OuterXml)); break;
                case "usergroup.asmx/GetGroupCollectionFromWeb": inner = wrap(op, "Groups", children(child(site, "Groups"), "Group").Select(g => g.OuterXml)); break;
                case "usergroup.asmx/GetUserLoginFromEmail": inner = getUserLoginFromEmail(site, call); break;
                default:
                    write(context.Response, 500, fault("Operation not answered: " + service + " " + op));
                    return;
            }
            write(context.Response, 200, envelope(op, inner));
        }

        #region sites, lists, users

        private XmlElement findSite(string path)
        {
            path = "/" + path.Trim('/');
            return mStore.SelectNodes("//Site").OfType<XmlElement>()
                .FirstOrDefault(s => string.Equals("/" + s.GetAttribute("Url").Trim('/'), path, StringComparison.OrdinalIgnoreCase));
        }

        private static XmlElement child(XmlElement parent, string name)
        {
            return parent == null ? null : parent[name];
        }

        private static IEnumerable<XmlElement> children(XmlElement parent, string name)
        {
            return parent == null ? Enumerable.Empty<XmlElement>() : parent.ChildNodes.OfType<XmlElement>().Where(e => e.Name == name);
        }

        private static bool isForms(XmlElement site)
        {
            return site.GetAttribute("Auth") == "Forms";
        }

        private static IEnumerable<XmlElement> users(XmlElement site)
        {
            return children(child(site, "Users"), "User");
        }

        /// <summary>
        /// The forms-login user of the request's cookie; on a site without forms login, the
        /// site's first user stands for the Windows user.
        /// </summary>
        private XmlElement currentUser(HttpListenerRequest request, XmlElement site)
        {
            var cookie = request.Cookies[cCookieName];
            if (cookie != null && mSessions.ContainsKey(cookie.Value))
                return mSessions[cookie.Value];
            return isForms(site) ? null : users(site).FirstOrDefault();
        }

        private string login(XmlElement site, string username, string password, HttpListenerResponse response)
        {
            string error = "PasswordNotMatch";
            if (!isForms(site))
                error = "NotInFormsAuthenticationMode";
            else
            {
                var user = users(site).FirstOrDefault(u => u.GetAttribute("LoginName") == username && u.GetAttribute("Password") == password);
                if (user != null)
                {
                    string token = Guid.NewGuid().ToString("N");
                    // Sessions last as long as the process and never time out or end, unlike a
                    // real forms-login ticket, which expires.
                    mSessions[token] = user;
                    response.AppendHeader("Set-Cookie", cCookieName + "=" + token + "; path=/");
                    return "<CookieName>" + cCookieName + "</CookieName><ErrorCode>NoError</ErrorCode>";
                }
            }
            return "<ErrorCode>" + error + "</ErrorCode>";
        }

        private XmlElement findList(XmlElement site, string listName)
        {
            var list = children(child(site, "Lists"), "List").FirstOrDefault(l =>
                string.Equals(l.GetAttribute("ID"), listName, StringComparison.OrdinalIgnoreCase) ||
                string.Equals(l.GetAttribute("Title"), listName, StringComparison.OrdinalIgnoreCase));
            if (list == null)
                throw new Exception("List does not exist: " + listName);
            return list;
        }

        private static XmlElement findView(XmlElement list, string viewName)
        {
            var views = children(child(list, "Views"), "View").ToList();
            return views.FirstOrDefault(v => string.Equals(v.GetAttribute("Name"), viewName, StringComparison.OrdinalIgnoreCase))
                ?? views.FirstOrDefault(v => v.GetAttribute("DefaultView") == "TRUE") ?? views.First();
        }

        private string siteUrl(XmlElement site)
        {
            return BaseUrl + site.GetAttribute("Url").Trim('/');
        }

        private static string listFolder(XmlElement site, XmlElement list)
        {
            string folder = list.GetAttribute("ServerTemplate") == "101" ? list.GetAttribute("Title") : "Lists/" + list.GetAttribute("Title");
            return (site.GetAttribute("Url").Trim('/') + "/" + folder).Trim('/');
        }

        private string webNode(XmlElement site, string name)
        {
            // Language is always 1033 here, while a real server reports each site's own language.
            return string.Format("<{0} Title=\"{1}\" Url=\"{2}\" Description=\"{3}\" Language=\"1033\" />", name,
                esc(site.GetAttribute("Title")), esc(siteUrl(site)), esc(site.GetAttribute("Description")));
        }

        private static string wrap(string op, string name, IEnumerable<string> content)
        {
            return "<" + op + "><" + name + ">" + string.Concat(content) + "</" + name + "></" + op + ">";
        }

        private string getUserLoginFromEmail(XmlElement site, XmlElement call)
        {
            var sb = new StringBuilder("<GetUserLoginFromEmail>");
            foreach (XmlElement request in call.GetElementsByTagName("User"))
            {
                string email = request.GetAttribute("Email");
                var user = users(site).FirstOrDefault(u => string.Equals(u.GetAttribute("Email"), email, StringComparison.OrdinalIgnoreCase));
                if (user != null)
                    sb.AppendFormat("<User Email=\"{0}\" Login=\"{1}\" DisplayName=\"{2}\" SiteUser=\"1\" />",
                        esc(email), esc(user.GetAttribute("LoginName")), esc(user.GetAttribute("Name")));
            }
            return sb.Append("</GetUserLoginFromEmail>").ToString();
        }

        #endregion

        #region lists and items

        private string listNode(XmlElement site, XmlElement list, string content)
        {
            var view = findView(list, "");
            // Version is always 1. BaseType is 1 for template 101 and 0 for every other template.
            // A real server raises Version as the list's schema changes and gives other base
            // types, such as 3 for discussion boards or 5 for issue lists.
            return string.Format("<List ID=\"{0}\" Title=\"{1}\" Description=\"{2}\" ServerTemplate=\"{3}\" BaseType=\"{4}\" Version=\"1\" DefaultViewUrl=\"{5}\" WebFullUrl=\"{6}\">{7}</List>",
                esc(list.GetAttribute("ID")), esc(list.GetAttribute("Title")), esc(list.GetAttribute("Description")),
                esc(list.GetAttribute("ServerTemplate")), list.GetAttribute("ServerTemplate") == "101" ? "1" : "0",
                esc(view.GetAttribute("Url")), esc("/" + site.GetAttribute("Url").Trim('/')), content);
        }

        private string getListCollection(XmlElement site)
        {
            return "<Lists>" + string.Concat(children(child(site, "Lists"), "List").Select(l => listNode(site, l, ""))) + "</Lists>";
        }

        private string getList(XmlElement site, XmlElement list)
        {
            // The regional settings always give time zone 0, while a real server gives the site's
            // own settings.
            return listNode(site, list, child(list, "Fields").OuterXml + "<RegionalSettings><TimeZone>0</TimeZone></RegionalSettings>");
        }

        private string getViewCollection(XmlElement site, XmlElement list)
        {
            return "<Views>" + string.Concat(children(child(list, "Views"), "View").Select(v =>
                string.Format("<View Name=\"{0}\" DisplayName=\"{1}\" Url=\"{2}\" DefaultView=\"{3}\" />", esc(v.GetAttribute("Name")),
                    esc(v.GetAttribute("DisplayName")), esc(v.GetAttribute("Url")), v.GetAttribute("DefaultView")))) + "</Views>";
        }

        private static string arg(XmlElement call, string name)
        {
            var e = call.ChildNodes.OfType<XmlElement>().FirstOrDefault(c => c.LocalName == name);
            return e == null ? "" : e.InnerText;
        }

        private static XmlElement argNode(XmlElement call, string name)
        {
            return call.ChildNodes.OfType<XmlElement>().FirstOrDefault(c => c.LocalName == name);
        }

        private static XmlElement descendant(XmlElement e, string name)
        {
            return e == null ? null : e.GetElementsByTagName(name).OfType<XmlElement>().FirstOrDefault();
        }

        /// <summary>
        /// The query's Where and OrderBy (or else the view's, the default view when none is named)
        /// are applied, then the row limit.
        /// </summary>
        private string getListItems(XmlElement site, XmlElement list, XmlElement call, XmlElement user)
        {
            var where = descendant(argNode(call, "query"), "Where");
            var orderBy = descendant(argNode(call, "query"), "OrderBy");
            var view = findView(list, arg(call, "viewName"));
            if (where == null)
                where = descendant(child(view, "Query"), "Where");
            if (orderBy == null)
                orderBy = descendant(child(view, "Query"), "OrderBy");

            int rowLimit;
            // A missing, non-numeric, zero or negative rowLimit returns every matching row. A real
            // server falls back to the view's row limit instead.
            if (!int.TryParse(arg(call, "rowLimit"), out rowLimit) || rowLimit <= 0)
                rowLimit = int.MaxValue;

            var caml = new Caml(user);
            var rows = children(child(list, "Items"), "Item").Where(item => where == null || caml.Matches(where, item));
            if (orderBy != null)
                rows = rows.OrderBy(r => r, Comparer<XmlElement>.Create((a, b) => children(orderBy, "FieldRef").Select(f =>
                    (f.GetAttribute("Ascending").ToUpper() == "FALSE" ? -1 : 1) * Caml.Order(fieldType(list, f.GetAttribute("Name")),
                    a.GetAttribute(f.GetAttribute("Name")), b.GetAttribute(f.GetAttribute("Name")))).FirstOrDefault(c => c != 0)));
            rows = rows.Take(rowLimit).ToList();
            // No ListItemCollectionPositionNext is written, so rows past the limit cannot be paged
            // to, unlike on a real server.
            return "<listitems " + cRowsetNs + "><rs:data ItemCount=\"" + rows.Count() + "\">" + string.Concat(rows.Select(r => row(site, list, r))) + "</rs:data></listitems>";
        }

        private static string fieldType(XmlElement list, string name)
        {
            var field = children(child(list, "Fields"), "Field").FirstOrDefault(f => f.GetAttribute("Name") == name);
            return field == null ? "Text" : field.GetAttribute("Type");
        }

        /// <summary>
        /// A person or lookup value written without "id;#" is stored as the server shows it: a
        /// person given by ID, login, email or name as "id;#name", a lookup ID as "id;#".
        /// </summary>
        private static string storedValue(XmlElement site, XmlElement list, string name, string value)
        {
            string type = fieldType(list, name);
            if (value.Length == 0 || value.Contains(";#") || !(type.StartsWith("User") || type.StartsWith("Lookup")))
                return value;
            if (type.StartsWith("Lookup"))
                return value + ";#";
            var user = users(site).FirstOrDefault(u => new[] { "ID", "LoginName", "Email", "Name" }.Any(a =>
                string.Equals(u.GetAttribute(a), value, StringComparison.OrdinalIgnoreCase)));
            return user == null ? value : user.GetAttribute("ID") + ";#" + user.GetAttribute("Name");
        }

        private static string row(XmlElement site, XmlElement list, XmlElement item)
        {
            var sb = new StringBuilder("<z:row");
            foreach (XmlAttribute a in item.Attributes)
                sb.AppendFormat(" ows_{0}=\"{1}\"", a.Name, esc(a.Value));
            string id = item.GetAttribute("ID");
            string folder = listFolder(site, list);
            if (!item.HasAttribute("FileRef"))
                sb.AppendFormat(" ows_FileRef=\"{0};#{1}/{0}_.000\"", id, esc(folder));
            if (!item.HasAttribute("FileDirRef"))
                sb.AppendFormat(" ows_FileDirRef=\"{0};#{1}\"", id, esc(folder));
            if (!item.HasAttribute("FSObjType"))
                sb.AppendFormat(" ows_FSObjType=\"{0};#0\"", id);
            return sb.Append(" />").ToString();
        }

        /// <summary>
        /// Runs each Method of the Batch: New adds an item with the next ID, Update sets its
        /// fields, Delete removes it. Each result carries the item as it now is.
        /// </summary>
        private string updateListItems(XmlElement site, XmlElement list, XmlElement call, XmlElement user)
        {
            var items = child(list, "Items");
            if (items == null)
                items = (XmlElement)list.AppendChild(mStore.CreateElement("Items"));
            string now = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss");
            string userValue = user == null ? "" : user.GetAttribute("ID") + ";#" + user.GetAttribute("Name");

            var sb = new StringBuilder("<Results " + cRowsetNs + ">");
            foreach (XmlElement method in descendant(argNode(call, "updates"), "Batch").GetElementsByTagName("Method"))
            {
                string cmd = method.GetAttribute("Cmd");
                var fields = method.GetElementsByTagName("Field").OfType<XmlElement>().ToDictionary(f => f.GetAttribute("Name"), f => f.InnerText);
                string id = fields.ContainsKey("ID") ? fields["ID"] : "";
                XmlElement item;
                if (cmd == "New")
                {
                    // The new ID is one more than the highest ID present. So after the highest
                    // item is deleted its ID is handed out again, for example items 1 to 3, delete
                    // 3, New gets 3. A real server never reuses a list item ID.
                    int next = children(items, "Item").Select(it => int.Parse(it.GetAttribute("ID"))).DefaultIfEmpty(0).Max() + 1;
                    id = next.ToString();
                    item = (XmlElement)items.AppendChild(mStore.CreateElement("Item"));
                    item.SetAttribute("ID", id);
                    item.SetAttribute("Created", now);
                    item.SetAttribute("Author", userValue);
                }
                else
                    item = children(items, "Item").FirstOrDefault(it => it.GetAttribute("ID") == id);

                sb.AppendFormat("<Result ID=\"{0},{1}\">", esc(method.GetAttribute("ID")), esc(cmd));
                if (item == null || (cmd != "New" && cmd != "Update" && cmd != "Delete"))
                {
                    sb.Append("<ErrorCode>0x81020016</ErrorCode><ErrorText>Item does not exist</ErrorText></Result>");
                    continue;
                }
                if (cmd == "Delete")
                    items.RemoveChild(item);
                else
                {
                    foreach (var f in fields.Where(f => f.Key != "ID"))
                        item.SetAttribute(f.Key, storedValue(site, list, f.Key, f.Value));
                    item.SetAttribute("Modified", now);
                    item.SetAttribute("Editor", userValue);
                }
                sb.Append("<ErrorCode>0x00000000</ErrorCode>");
                if (cmd != "Delete")
                    sb.Append(row(site, list, item));
                sb.Append("</Result>");
            }
            return sb.Append("</Results>").ToString();
        }

        #endregion

        #region SOAP

        private static string esc(string s)
        {
            return System.Security.SecurityElement.Escape(s ?? "");
        }

        /// <summary>
        /// The result element holds the answer's XML; for Login it is the LoginResult itself.
        /// </summary>
        private static string envelope(string op, string inner)
        {
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"" + cEnvelopeNs + "\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\"><soap:Body>" +
                "<" + op + "Response xmlns=\"" + cSoapNs + "\"><" + op + "Result>" + inner + "</" + op + "Result></" + op + "Response></soap:Body></soap:Envelope>";
        }

        private static string fault(string message)
        {
            // The message goes only into faultstring, with no detail element, while a real
            // server's faults also carry it in detail as errorstring, with an errorcode.
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"" + cEnvelopeNs + "\"><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>" +
                esc(message) + "</faultstring></soap:Fault></soap:Body></soap:Envelope>";
        }

        private static void write(HttpListenerResponse response, int status, string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text);
            response.StatusCode = status;
            response.ContentType = "text/xml; charset=utf-8";
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.OutputStream.Close();
        }

        #endregion
    }
}
