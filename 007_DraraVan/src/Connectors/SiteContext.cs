namespace DraraVan.Connectors
{
	/// <summary>
	/// One site whose connection an Amalgam tests for its host, and whether its sub-sites are
	/// included.
	/// </summary>
	public class SiteContext
	{
		public Site Site { get; private set; }
		public bool IncludeSubsites { get; private set; }

		public SiteContext(Site site, bool includeSubsites)
		{
			Site = site;
			IncludeSubsites = includeSubsites;
		}

		public bool TestConnection()
		{
			return Site.TestConnection();
		}
	}
}
