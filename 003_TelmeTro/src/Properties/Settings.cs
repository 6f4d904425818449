/*
 * Keeps the add-in's options for each user through the .NET settings system. One shared instance,
 * reached through Default, holds every value. Each property reads or writes the base class's store
 * under a string key equal to its own name. A value the user never saved comes from its
 * DefaultSettingValue string, converted to the property's type, and changes stay in memory until
 * Save is called on the instance.
 */
using System.Configuration;

namespace TelmeTro.Properties
{
    /// <summary>
    /// The add-in's user settings, read by the options pane, logging and the sync code, and saved by
    /// the options pane.
    /// </summary>
    public sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Built once, when the class is first used; Synchronized wraps it so the base class's
        /// members are reached under a lock, letting callers on different threads share this one
        /// instance.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// The indexer key must match the property name exactly: the base class looks the setting
        /// up by that string, so renaming only one of them makes the get or set throw at run time.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("False")]
        public bool DefaultItemURLIsEdit { get { return (bool)this["DefaultItemURLIsEdit"]; } set { this["DefaultItemURLIsEdit"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool CollapseNewMapParts { get { return (bool)this["CollapseNewMapParts"]; } set { this["CollapseNewMapParts"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool RefreshOnMapOpen { get { return (bool)this["RefreshOnMapOpen"]; } set { this["RefreshOnMapOpen"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool PeriodicRefreshEnabled { get { return (bool)this["PeriodicRefreshEnabled"]; } set { this["PeriodicRefreshEnabled"] = value; } }

        /// <summary>Milliseconds; 0 when none is stored yet.</summary>
        [UserScopedSetting, DefaultSettingValue("0")]
        public int PeriodicRefreshInterval { get { return (int)this["PeriodicRefreshInterval"]; } set { this["PeriodicRefreshInterval"] = value; } }

        /// <summary>
        /// The "True" and "False" default strings are converted to bool when the setting is first
        /// read; a user who never saved the options gets update-on-close, its notice, standard
        /// logging and the null-percent option turned on.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("True")]
        public bool UpdateOnBrowserClose { get { return (bool)this["UpdateOnBrowserClose"]; } set { this["UpdateOnBrowserClose"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool ShowUpdateOnBrowserClose { get { return (bool)this["ShowUpdateOnBrowserClose"]; } set { this["ShowUpdateOnBrowserClose"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool ShowSyncActivityWindow { get { return (bool)this["ShowSyncActivityWindow"]; } set { this["ShowSyncActivityWindow"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool LogActivityToStandardLog { get { return (bool)this["LogActivityToStandardLog"]; } set { this["LogActivityToStandardLog"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool LogActivityToXmlFile { get { return (bool)this["LogActivityToXmlFile"]; } set { this["LogActivityToXmlFile"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool SaveXmlFileOnEveryUpdate { get { return (bool)this["SaveXmlFileOnEveryUpdate"]; } set { this["SaveXmlFileOnEveryUpdate"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool LogVerbose { get { return (bool)this["LogVerbose"]; } set { this["LogVerbose"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool SPConversionNullPercentEqualsZero { get { return (bool)this["SPConversionNullPercentEqualsZero"]; } set { this["SPConversionNullPercentEqualsZero"] = value; } }
    }
}
