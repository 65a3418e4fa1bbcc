using System.Configuration;

namespace ElvoTra.Properties
{
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        /// <summary>
        /// The pay page. A relative address is read from the program's own folder.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("paypage.html")]
        public string PayProxySdkUri
        {
            get { return (string)this["PayProxySdkUri"]; }
        }
    }
}
