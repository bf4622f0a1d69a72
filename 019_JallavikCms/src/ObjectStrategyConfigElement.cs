namespace Jallavik.Cms {
    using System.Configuration;

    /// <summary>
    /// One object of the objectFactory section (e.g. "Content"): its name and the strategies
    /// configured for it.
    /// </summary>
    public class ObjectStrategyConfigElement : ConfigurationElement {

        /// <summary>
        /// The object name GetStrategyList looks up.
        /// </summary>
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name {
            get { return (string)base["name"]; }
        }

        /// <summary>
        /// The strategies configured for this object, in configuration order.
        /// </summary>
        [ConfigurationProperty("strategies")]
        public StrategyConfigInfoCollection Strategies {
            get { return (StrategyConfigInfoCollection)base["strategies"]; }
        }
    }
}
