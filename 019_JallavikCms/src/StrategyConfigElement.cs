namespace Jallavik.Cms {
    using System.Configuration;

    /// <summary>
    /// One strategy of an object in the objectFactory section: a name and the type to create.
    /// </summary>
    public class StrategyConfigElement : ConfigurationElement {

        /// <summary>
        /// The strategy's name, unique within its object.
        /// </summary>
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name {
            get { return (string)base["name"]; }
        }

        /// <summary>
        /// The type name: assembly-qualified ("Ns.Type, Assembly") or bare; null when not given.
        /// </summary>
        [ConfigurationProperty("type")]
        public string Type {
            get { return string.IsNullOrEmpty((string)base["type"]) ? null : (string)base["type"]; }
        }
    }
}
