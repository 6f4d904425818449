using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using DraraVan.Connectors;

namespace TelmeTro.SiteConnections
{
	/// <summary>
	/// A collection of site connections, found by key, name or URL. The user's own collection is
	/// AppSiteConnections.Connections; a sync definition holds the ones it reads.
	/// </summary>
	[Serializable()]
	public class SPSiteConnections
	{
		private List<SPSiteConnection> _items = new List<SPSiteConnection>();

		public List<SPSiteConnection> Items
		{
			get { return _items; }
			set { _items = value; }
		}

		public void Clear()
		{
			_items.Clear();
		}

		public void AddSiteConnection(SPSiteConnection siteConnection)
		{
			if (siteConnection != null)
				_items.Add(siteConnection);
		}

		/// <summary>
		/// Adds a connection for the URL unless one exists; with uniqueName the display name is
		/// made unique within the collection.
		/// </summary>
		public SPSiteConnection AddSiteConnection(string displayName, string siteUrl, bool uniqueName)
		{
			SPSiteConnection siteConnection = GetSiteConnectionByUrl(siteUrl);
			if (siteConnection == null)
			{
				if (uniqueName)
					displayName = GetUniqueSiteName(this, displayName);
				siteConnection = new SPSiteConnection(displayName, siteUrl);
				_items.Add(siteConnection);
			}
			return siteConnection;
		}

		public void Remove(string key)
		{
			SPSiteConnection siteConnection = GetSiteConnection(key);
			if (siteConnection != null)
				_items.Remove(siteConnection);
		}

		public bool ContainsSiteConnectionKey(string key)
		{
			return GetSiteConnection(key) != null;
		}

		public bool ContainsSiteConnectionUrl(string siteUrl)
		{
			return GetSiteConnectionByUrl(siteUrl) != null;
		}

		public SPSiteConnection GetSiteConnection(string key)
		{
			return _items.Find(delegate(SPSiteConnection sc) { return sc.Key == key; });
		}

		public SPSiteConnection GetSiteConnection(Site site)
		{
			return GetSiteConnectionByUrl(SPUtils.GetSiteUriString(site));
		}

		public SPSiteConnection GetSiteConnectionByName(string displayName)
		{
			return _items.Find(delegate(SPSiteConnection sc) { return sc.DisplayName == displayName; });
		}

		/// <summary>
		/// URLs are compared without case and with a trailing slash, as SPSiteConnection keeps them.
		/// </summary>
		public SPSiteConnection GetSiteConnectionByUrl(string siteUrl)
		{
			string url = normalizeUrl(siteUrl);
			return _items.Find(delegate(SPSiteConnection sc) { return normalizeUrl(sc.SiteUrl) == url; });
		}

		/// <summary>
		/// True when both collections hold the same set of site URLs.
		/// </summary>
		public bool UrlsMatch(SPSiteConnections other)
		{
			if (other == null || other._items.Count != _items.Count)
				return false;
			foreach (SPSiteConnection sc in _items)
			{
				if (!other.ContainsSiteConnectionUrl(sc.SiteUrl))
					return false;
			}
			return true;
		}

		/// <summary>
		/// True when any of the URLs is one of these sites, or, unless exactMatch, lies below one.
		/// </summary>
		public bool ContainsMatchingSiteConnections(List<string> urls, bool exactMatch)
		{
			foreach (string siteUrl in urls)
			{
				string url = normalizeUrl(siteUrl);
				foreach (SPSiteConnection sc in _items)
				{
					string scUrl = normalizeUrl(sc.SiteUrl);
					if (url == scUrl || (!exactMatch && url.StartsWith(scUrl)))
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns the name, or the name followed by " (2)", " (3)"... when the collection already
		/// holds a connection of that name.
		/// </summary>
		public static string GetUniqueSiteName(SPSiteConnections siteConnections, string name)
		{
			string uniqueName = name;
			int count = 2;
			while (siteConnections != null && siteConnections.GetSiteConnectionByName(uniqueName) != null)
			{
				uniqueName = name + " (" + count.ToString() + ")";
				count++;
			}
			return uniqueName;
		}

		public void Store(string fileName)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(SPSiteConnections));
			using (StreamWriter writer = new StreamWriter(fileName))
				serializer.Serialize(writer, this);
		}

		public static SPSiteConnections Load(string fileName)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(SPSiteConnections));
			using (StreamReader reader = new StreamReader(fileName))
				return (SPSiteConnections)serializer.Deserialize(reader);
		}

		/// <summary>
		/// Strips the per-user data (connection dates and errors) from a stored connections file, so
		/// it can be shared.
		/// </summary>
		public static void ClearUserData(string fileName)
		{
			SPSiteConnections siteConnections = Load(fileName);
			foreach (SPSiteConnection sc in siteConnections.Items)
				sc.ClearUserData();
			siteConnections.Store(fileName);
		}

		private static string normalizeUrl(string url)
		{
			if (url == null)
				return "";
			url = url.ToLowerInvariant();
			if (!url.EndsWith("/"))
				url += "/";
			return url;
		}
	}
}
