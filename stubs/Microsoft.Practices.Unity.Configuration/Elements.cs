// Stand-in for Microsoft.Practices.Unity.Configuration (Unity 2.x): the elements of a Unity section.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Practices.Unity.Configuration
{
    /// <summary>A short name for a type.</summary>
    public class AliasElement
    {
        public AliasElement(string alias, string typeName)
        {
            Alias = alias;
            TypeName = typeName;
        }

        public string Alias { get; private set; }

        public string TypeName { get; private set; }
    }

    public class AliasElementCollection : IEnumerable<AliasElement>
    {
        private readonly List<AliasElement> items = new List<AliasElement>();

        internal void Add(AliasElement element)
        {
            items.Add(element);
        }

        public IEnumerator<AliasElement> GetEnumerator()
        {
            return items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    /// <summary>The containers of a section; the indexer gives null for a name not defined.</summary>
    public class ContainerElementCollection : IEnumerable<ContainerElement>
    {
        private readonly List<ContainerElement> items = new List<ContainerElement>();

        internal void Add(ContainerElement element)
        {
            items.Add(element);
        }

        public ContainerElement this[string name]
        {
            get { return items.FirstOrDefault(c => string.Equals(c.Name ?? string.Empty, name ?? string.Empty, StringComparison.Ordinal)); }
        }

        public IEnumerator<ContainerElement> GetEnumerator()
        {
            return items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    /// <summary>A named set of registrations.</summary>
    public class ContainerElement
    {
        private readonly List<RegisterElement> registrations = new List<RegisterElement>();

        public string Name { get; private set; }

        public IEnumerable<RegisterElement> Registrations
        {
            get { return registrations; }
        }

        internal static ContainerElement Load(XElement e)
        {
            var container = new ContainerElement { Name = UnityConfigurationSection.Attr(e, "name") ?? string.Empty };
            // Only register children are read here; a Unity container element may also hold
            // instance and extension children, which this stub skips.
            container.registrations.AddRange(e.Elements().Where(r => r.Name.LocalName == "register").Select(RegisterElement.Load));
            return container;
        }

        internal void ConfigureContainer(IUnityContainer container, UnityConfigurationSection.TypeResolver types)
        {
            foreach (var registration in registrations)
            {
                registration.ConfigureContainer(container, types);
            }
        }
    }

    /// <summary>A type mapping with its lifetime.</summary>
    public class RegisterElement
    {
        public string TypeName { get; private set; }

        public string MapToName { get; private set; }

        public string Name { get; private set; }

        public string LifetimeTypeName { get; private set; }

        internal static RegisterElement Load(XElement e)
        {
            // Of a register element's children only lifetime is read, and only its type; in Unity
            // a register element can also carry constructor, property and method children that
            // shape the registration.
            var lifetime = e.Elements().FirstOrDefault(l => l.Name.LocalName == "lifetime");
            return new RegisterElement
            {
                TypeName = UnityConfigurationSection.Attr(e, "type"),
                MapToName = UnityConfigurationSection.Attr(e, "mapTo"),
                Name = UnityConfigurationSection.Attr(e, "name"),
                LifetimeTypeName = lifetime == null ? null : UnityConfigurationSection.Attr(lifetime, "type")
            };
        }

        internal void ConfigureContainer(IUnityContainer container, UnityConfigurationSection.TypeResolver types)
        {
            var from = types.Resolve(TypeName);
            var to = types.Resolve(MapToName) ?? from;
            LifetimeManager lifetime = null;
            if (!string.IsNullOrEmpty(LifetimeTypeName))
            {
                lifetime = (LifetimeManager)Activator.CreateInstance(types.Resolve(LifetimeTypeName));
            }
            container.RegisterType(from == to ? null : from, to, Name, lifetime);
        }
    }
}
