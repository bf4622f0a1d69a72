// Stand-in for Microsoft.Practices.EnterpriseLibrary.Common (Enterprise Library): configuration
// elements named by "name" and typed by "type", their collection, and the section base.
using System;
using System.ComponentModel;
using System.Configuration;

namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration
{
    /// <summary>A configuration element with a name and the type it configures.</summary>
    public class NameTypeConfigurationElement : ConfigurationElement
    {
        public NameTypeConfigurationElement() { }

        public NameTypeConfigurationElement(string name, Type type)
        {
            Name = name;
            Type = type;
        }

        [ConfigurationProperty("name", IsKey = true, IsRequired = true)]
        public string Name
        {
            get { return (string)this["name"]; }
            set { this["name"] = value; }
        }

        [ConfigurationProperty("type", IsRequired = true)]
        [TypeConverter(typeof(TypeNameConverter))]
        public Type Type
        {
            get { return (Type)this["type"]; }
            set { this["type"] = value; }
        }
    }

    /// <summary>Elements keyed by name, each made as TCustomElementData.</summary>
    public class NameTypeConfigurationElementCollection<T, TCustomElementData> : ConfigurationElementCollection
        where T : NameTypeConfigurationElement, new()
        where TCustomElementData : T, new()
    {
        public T Get(string name) { return (T)BaseGet(name); }

        public void Add(T element) { BaseAdd(element, true); }

        protected override ConfigurationElement CreateNewElement() { return new TCustomElementData(); }

        protected override object GetElementKey(ConfigurationElement element) { return ((T)element).Name; }
    }

    /// <summary>The base of Enterprise Library's configuration sections.</summary>
    public class SerializableConfigurationSection : ConfigurationSection
    {
    }
}
