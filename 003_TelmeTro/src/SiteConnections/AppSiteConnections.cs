using System;
using System.IO;

namespace TelmeTro.SiteConnections
{
	/// <summary>
	/// The user's own site connections, read from and stored in the add-in's site connections file
	/// (MMUtils.GetSiteConnectionsFilePath).
	/// </summary>
	public static class AppSiteConnections
	{
		private static SPSiteConnections _connections;

		/// <summary>
		/// Read from the file on first use; an unreadable or missing file gives an empty collection.
		/// </summary>
		public static SPSiteConnections Connections
		{
			get
			{
				if (_connections == null)
				{
					string path = MMUtils.GetSiteConnectionsFilePath();
					try
					{
						_connections = File.Exists(path) ? SPSiteConnections.Load(path) : new SPSiteConnections();
					}
					catch (Exception ex)
					{
						Logging.LogException(ex, "Unable to read the site connections file " + path);
						_connections = new SPSiteConnections();
					}
				}
				return _connections;
			}
		}

		public static void Store()
		{
			try
			{
				string path = MMUtils.GetSiteConnectionsFilePath();
				Directory.CreateDirectory(Path.GetDirectoryName(path));
				Connections.Store(path);
			}
			catch (Exception ex)
			{
				ErrorHandling.HandleException(ex, "Unable to store the site connections.", true);
			}
		}

		/// <summary>
		/// Adds a connection for the URL unless the user has one, and stores the collection.
		/// </summary>
		public static SPSiteConnection UIAddConnection(string displayName, string siteUrl)
		{
			SPSiteConnection siteConnection = Connections.GetSiteConnectionByUrl(siteUrl);
			if (siteConnection == null)
			{
				siteConnection = Connections.AddSiteConnection(displayName, siteUrl, true);
				Store();
			}
			return siteConnection;
		}

		/// <summary>
		/// Returns false when no connection has this URL.
		/// </summary>
		public static bool UpdateLastAttemptDate(string siteUrl, DateTime attemptDate)
		{
			SPSiteConnection siteConnection = Connections.GetSiteConnectionByUrl(siteUrl);
			if (siteConnection == null)
				return false;
			siteConnection.LastConnectionAttempt = attemptDate;
			Store();
			return true;
		}

		/// <summary>
		/// The attempt and the success get the same date, so the connection reads as successful.
		/// Returns false when no connection has this URL.
		/// </summary>
		public static bool UpdateLastSuccessDate(string siteUrl, DateTime successDate)
		{
			SPSiteConnection siteConnection = Connections.GetSiteConnectionByUrl(siteUrl);
			if (siteConnection == null)
				return false;
			siteConnection.LastConnectionAttempt = successDate;
			siteConnection.LastSuccessfulConnection = successDate;
			Store();
			return true;
		}

		/// <summary>
		/// Adds the file's connections whose URLs the user does not have yet, and stores the
		/// collection. Returns false when the file can't be read.
		/// </summary>
		public static bool ImportSiteConnections(string fileName)
		{
			bool success = true;
			try
			{
				SPSiteConnections imported = SPSiteConnections.Load(fileName);
				foreach (SPSiteConnection sc in imported.Items)
				{
					if (!Connections.ContainsSiteConnectionUrl(sc.SiteUrl))
					{
						sc.DisplayName = SPSiteConnections.GetUniqueSiteName(Connections, sc.DisplayName);
						Connections.AddSiteConnection(sc);
					}
				}
				Store();
			}
			catch (Exception ex)
			{
				success = false;
				ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_ImportingSCs, ex.Message), true);
			}
			return success;
		}
	}
}
