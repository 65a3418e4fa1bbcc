/*
 * Exposes the lender service address as a read-only application setting. Default is one
 * synchronized instance, and ServiceUrl falls back to the built-in local address when
 * configuration sets none.
 */
using System.Configuration;

namespace Mellanix.Properties
{
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Where applications are posted: the lender service.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("http://127.0.0.1:5080/application")]
        public string ServiceUrl
        {
            get { return (string)this["ServiceUrl"]; }
        }
    }
}
