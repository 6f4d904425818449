/*
 * Lists the kinds of synchronization, each with a fixed integer code, so stored or compared values
 * stay stable; None is zero, which is also the default value of an unset field of this enum.
 */
namespace TelmeTro.Data
{
    /// <summary>
    /// Value indicating type of synchronization.
    /// </summary>
    public enum SyncDefinitionType
    {
        None = 0,
        SharePointList = 1,
        MyTasks = 2,
        Issues = 3,
        MyCalendar = 4,
        SharePointSearch = 5,
        SharePointDocuments = 6,
        SiteExplorer = 7,
        Images = 8,
        Dashboard = 9,
        SharePointCustomList = 10,
        ImportResources = 11,
        ImportCategories = 12
    }
}
