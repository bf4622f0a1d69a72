// Stand-in for Microsoft.Practices.Unity.Configuration (Unity 2.x): the section is read from its XML.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.Practices.Unity.Configuration
{
    /// <summary>
    /// A Unity configuration section: aliases, namespaces and assemblies to search for type names,
    /// and named containers of registrations.
    /// </summary>
    /// <example>
    /// &lt;unity xmlns="http://schemas.microsoft.com/practices/2010/unity"&gt;
    ///   &lt;alias alias="IFileService" type="Jallavik.Storage.IFileService, Jallavik.Storage" /&gt;
    ///   &lt;container name="storageContainer"&gt;
    ///     &lt;register type="IFileService" mapTo="Jallavik.Storage.FileService, Jallavik.Storage"&gt;
    ///       &lt;lifetime type="singleton" /&gt;
    ///     &lt;/register&gt;
    ///   &lt;/container&gt;
    /// &lt;/unity&gt;
    /// </example>
    public class UnityConfigurationSection : ConfigurationSection
    {
        private readonly AliasElementCollection typeAliases = new AliasElementCollection();
        private readonly ContainerElementCollection containers = new ContainerElementCollection();
        private readonly List<string> namespaces = new List<string>();
        private readonly List<string> assemblies = new List<string>();

        public AliasElementCollection TypeAliases
        {
            get { return typeAliases; }
        }

        public ContainerElementCollection Containers
        {
            get { return containers; }
        }

        /// <summary>
        /// Applies the unnamed container.
        /// </summary>
        public IUnityContainer Configure(IUnityContainer container)
        {
            return Configure(container, string.Empty);
        }

        /// <summary>
        /// Applies the named container's registrations to the given container.
        /// </summary>
        public IUnityContainer Configure(IUnityContainer container, string configuredContainerName)
        {
            var element = containers[configuredContainerName ?? string.Empty];
            if (element == null)
            {
                throw new ArgumentException(string.Format("The container named \"{0}\" is not defined in this configuration section.", configuredContainerName), "configuredContainerName");
            }
            element.ConfigureContainer(container, new TypeResolver(this));
            return container;
        }

        protected override void DeserializeSection(XmlReader reader)
        {
            reader.MoveToContent();
            var root = XElement.Parse(reader.ReadOuterXml());
            Load(root);
        }

        /// <summary>
        /// Reads the section's XML.
        /// </summary>
        internal void Load(XElement root)
        {
            foreach (var e in root.Elements())
            {
                switch (e.Name.LocalName)
                {
                    case "alias":
                        typeAliases.Add(new AliasElement(Attr(e, "alias"), Attr(e, "type")));
                        break;
                    case "namespace":
                        namespaces.Add(Attr(e, "name"));
                        break;
                    case "assembly":
                        assemblies.Add(Attr(e, "name"));
                        break;
                    case "container":
                        containers.Add(ContainerElement.Load(e));
                        break;
                }
            }
        }

        internal static string Attr(XElement e, string name)
        {
            var a = e.Attribute(name);
            return a == null ? null : a.Value;
        }

        /// <summary>
        /// Turns the type names of the section into types: aliases first, then assembly-qualified
        /// names, then the declared namespaces and assemblies.
        /// </summary>
        internal sealed class TypeResolver
        {
            private static readonly Dictionary<string, Type> BuiltIn = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase)
            {
                { "singleton", typeof(ContainerControlledLifetimeManager) }, { "transient", typeof(TransientLifetimeManager) },
                { "perthread", typeof(PerThreadLifetimeManager) }
            };

            private readonly UnityConfigurationSection section;

            public TypeResolver(UnityConfigurationSection section)
            {
                this.section = section;
            }

            public Type Resolve(string name)
            {
                if (string.IsNullOrEmpty(name))
                {
                    return null;
                }
                var alias = section.typeAliases.FirstOrDefault(a => a.Alias == name);
                if (alias != null)
                {
                    name = alias.TypeName;
                }
                Type type;
                if (BuiltIn.TryGetValue(name, out type))
                {
                    return type;
                }
                type = Type.GetType(name, false);
                if (type != null)
                {
                    return type;
                }
                var candidates = new List<string> { name };
                candidates.AddRange(section.namespaces.Select(ns => ns + "." + name));
                foreach (var candidate in candidates)
                {
                    foreach (var asm in section.assemblies)
                    {
                        type = Type.GetType(candidate + ", " + asm, false);
                        if (type != null)
                        {
                            return type;
                        }
                    }
                }
                throw new InvalidOperationException(string.Format("The type name or alias {0} could not be resolved.", name));
            }
        }
    }
}
