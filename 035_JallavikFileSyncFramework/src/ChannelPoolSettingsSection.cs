/*
 * Exposes the "channelPoolSettings" configuration section, which holds one integer pool size that
 * falls back to 10 when the attribute is missing.
 */
using System.Configuration;

namespace Jallavik.FileSync.Framework
{
    internal class ChannelPoolSettingsSection : ConfigurationSection
    {
        private const string PoolSizeString = "poolSize";
        private const int DefaultPoolSize = 10;

        public ChannelPoolSettingsSection()
        {
        }

        /// <summary>
        /// The attribute supplies the default of 10, so reading PoolSize from a section that omits
        /// "poolSize" returns 10 and does not throw.
        /// </summary>
        [ConfigurationProperty(PoolSizeString, DefaultValue = DefaultPoolSize)]
        public int PoolSize
        {
            get { return (int)this[PoolSizeString]; }
            set { this[PoolSizeString] = value; }
        }

        internal static ChannelPoolSettingsSection GetSection()
        {
            // ConfigurationManager returns null when no section with this name is declared, so
            // callers must handle a null result.
            return (ChannelPoolSettingsSection)ConfigurationManager.GetSection("channelPoolSettings");
        }
    }
}
