/*
 * Configuration section that exposes the objectStrategies element as a collection of strategy
 * entries keyed by Name.
 */
namespace Jallavik.Cms {
    using System.Configuration;

    public class ObjectFactorySection : ConfigurationSection {
        [ConfigurationProperty("objectStrategies")]
        public ObjectStrategyConfigInfoCollection ObjectStrategies => (ObjectStrategyConfigInfoCollection)base["objectStrategies"];
    }
}
