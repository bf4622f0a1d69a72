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
    /// and named containers of registrations and instances.
    /// </summary>
    /// <example>
    /// &lt;unity xmlns="http://schemas.microsoft.com/practices/2010/unity"&gt;
    ///   &lt;alias alias="IFileService" type="Jallavik.Storage.IFileService, Jallavik.Storage" /&gt;
    ///   &lt;container name="storageContainer"&gt;
    ///     &lt;register type="IFileService" mapTo="Jallavik.Storage.FileService, Jallavik.Storage"&gt;
    ///       &lt;lifetime type="singleton" /&gt;
    ///       &lt;constructor&gt;&lt;param name="root" value="/tmp" /&gt;&lt;/constructor&gt;
    ///     &lt;/register&gt;
    ///     &lt;instance type="System.String" name="root" value="/tmp" /&gt;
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
        /// Applies the unnamed container (or, when there is none, the first one).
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
            if (element == null && string.IsNullOrEmpty(configuredContainerName))
            {
                element = containers.FirstOrDefault();
            }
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
        /// Reads the section's XML; the Unity 2 names are read, and the older typeAliases, containers,
        /// types and type wrappers are looked through.
        /// </summary>
        internal void Load(XElement root)
        {
            foreach (var e in Children(root))
            {
                switch (e.Name.LocalName)
                {
                    case "alias":
                    case "typeAlias":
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

        /// <summary>
        /// The element's children, with the wrapper elements of the older schema looked through.
        /// </summary>
        internal static IEnumerable<XElement> Children(XElement e)
        {
            foreach (var child in e.Elements())
            {
                switch (child.Name.LocalName)
                {
                    case "typeAliases":
                    case "containers":
                    case "types":
                    case "instances":
                    case "typeConfig":
                        foreach (var inner in Children(child))
                        {
                            yield return inner;
                        }
                        break;
                    default:
                        yield return child;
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
                { "sbyte", typeof(sbyte) }, { "short", typeof(short) }, { "int", typeof(int) }, { "integer", typeof(int) },
                { "long", typeof(long) }, { "byte", typeof(byte) }, { "ushort", typeof(ushort) }, { "uint", typeof(uint) },
                { "ulong", typeof(ulong) }, { "float", typeof(float) }, { "single", typeof(float) }, { "double", typeof(double) },
                { "decimal", typeof(decimal) }, { "char", typeof(char) }, { "bool", typeof(bool) }, { "object", typeof(object) },
                { "string", typeof(string) }, { "datetime", typeof(DateTime) }, { "date", typeof(DateTime) }, { "guid", typeof(Guid) },
                { "singleton", typeof(ContainerControlledLifetimeManager) }, { "transient", typeof(TransientLifetimeManager) },
                { "perthread", typeof(PerThreadLifetimeManager) }, { "external", typeof(ExternallyControlledLifetimeManager) },
                { "hierarchical", typeof(HierarchicalLifetimeManager) }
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
                type = Type.GetType(name, false) ?? typeof(LifetimeManager).Assembly.GetType(name, false);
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
                    type = typeof(LifetimeManager).Assembly.GetType(candidate, false);
                    if (type != null)
                    {
                        return type;
                    }
                }
                throw new InvalidOperationException(string.Format("The type name or alias {0} could not be resolved.", name));
            }
        }
    }
}
