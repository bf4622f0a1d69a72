namespace Jallavik.Cms {
    using System.Configuration;

    /// <summary>
    /// A collection of StrategyConfigElements
    /// </summary>
    /// <suppressMessage target= "Microsoft.Design"/>
    public class StrategyConfigInfoCollection : ConfigurationElementCollection {
        /// <summary>
        /// Gets the element key for a specified configuration element when overridden in a derived class.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Object"/> that acts as the key for the specified <see cref="T:System.Configuration.ConfigurationElement"/>.
        /// </returns>
        /// <param name="element">The <see cref="T:System.Configuration.ConfigurationElement"/> to return the key for.</param>
        protected override object GetElementKey(ConfigurationElement element) {
            // Elements are keyed by Name, so two elements with the same name collide in the
            // collection.
            return ((StrategyConfigElement)element).Name;
        }

        /// <summary>
        /// When overridden in a derived class, creates a new <see cref="T:System.Configuration.ConfigurationElement"/>.
        /// </summary>
        /// <returns>
        /// A new <see cref="T:System.Configuration.ConfigurationElement"/>.
        /// </returns>
        protected override ConfigurationElement CreateNewElement() {
            return new StrategyConfigElement();
        }

        /// <summary>
        /// Gets the <see cref="Jallavik.Cms.StrategyConfigElement"/> with the specified name.
        /// </summary>
        /// <param name="name">The name.</param>
        public new StrategyConfigElement this[string name] {
            get {
                // BaseGet returns null when no element has the given name.
                return (StrategyConfigElement)BaseGet(name);
            }
        }
    }
}
