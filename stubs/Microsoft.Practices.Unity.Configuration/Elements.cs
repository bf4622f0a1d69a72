// Stand-in for Microsoft.Practices.Unity.Configuration (Unity 2.x): the elements of a Unity section.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Reflection;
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

    /// <summary>A named set of registrations and instances.</summary>
    public class ContainerElement
    {
        private readonly List<RegisterElement> registrations = new List<RegisterElement>();
        private readonly List<InstanceElement> instances = new List<InstanceElement>();

        public string Name { get; private set; }

        public IEnumerable<RegisterElement> Registrations
        {
            get { return registrations; }
        }

        public IEnumerable<InstanceElement> Instances
        {
            get { return instances; }
        }

        internal static ContainerElement Load(XElement e)
        {
            var container = new ContainerElement { Name = UnityConfigurationSection.Attr(e, "name") ?? string.Empty };
            foreach (var child in UnityConfigurationSection.Children(e))
            {
                switch (child.Name.LocalName)
                {
                    case "register":
                    case "type":
                        container.registrations.Add(RegisterElement.Load(child));
                        break;
                    case "instance":
                    case "add":
                        container.instances.Add(new InstanceElement
                        {
                            TypeName = UnityConfigurationSection.Attr(child, "type"),
                            Name = UnityConfigurationSection.Attr(child, "name"),
                            Value = UnityConfigurationSection.Attr(child, "value"),
                            TypeConverterTypeName = UnityConfigurationSection.Attr(child, "typeConverter")
                        });
                        break;
                }
            }
            return container;
        }

        internal void ConfigureContainer(IUnityContainer container, UnityConfigurationSection.TypeResolver types)
        {
            foreach (var instance in instances)
            {
                var type = types.Resolve(instance.TypeName) ?? typeof(string);
                container.RegisterInstance(type, instance.Name, ValueConversion.Convert(instance.Value, type, types.Resolve(instance.TypeConverterTypeName)), new ContainerControlledLifetimeManager());
            }
            foreach (var registration in registrations)
            {
                registration.ConfigureContainer(container, types);
            }
        }
    }

    /// <summary>An instance given by its value in the configuration.</summary>
    public class InstanceElement
    {
        public string TypeName { get; internal set; }

        public string Name { get; internal set; }

        public string Value { get; internal set; }

        public string TypeConverterTypeName { get; internal set; }
    }

    /// <summary>A type mapping with its lifetime, constructor parameters and properties.</summary>
    public class RegisterElement
    {
        private readonly List<ParameterElement> constructorParameters = new List<ParameterElement>();
        private readonly List<ParameterElement> properties = new List<ParameterElement>();
        private bool hasConstructor;

        public string TypeName { get; private set; }

        public string MapToName { get; private set; }

        public string Name { get; private set; }

        public string LifetimeTypeName { get; private set; }

        internal static RegisterElement Load(XElement e)
        {
            var register = new RegisterElement
            {
                TypeName = UnityConfigurationSection.Attr(e, "type"),
                MapToName = UnityConfigurationSection.Attr(e, "mapTo"),
                Name = UnityConfigurationSection.Attr(e, "name")
            };
            foreach (var child in UnityConfigurationSection.Children(e))
            {
                switch (child.Name.LocalName)
                {
                    case "lifetime":
                        register.LifetimeTypeName = UnityConfigurationSection.Attr(child, "type");
                        break;
                    case "constructor":
                        register.hasConstructor = true;
                        register.constructorParameters.AddRange(child.Elements().Where(p => p.Name.LocalName == "param").Select(ParameterElement.Load));
                        break;
                    case "property":
                        register.properties.Add(ParameterElement.Load(child));
                        break;
                }
            }
            return register;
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

            var members = new List<InjectionMember>();
            if (hasConstructor)
            {
                members.Add(new InjectionConstructor(ConstructorValues(to, types)));
            }
            foreach (var property in properties)
            {
                var info = to.GetProperty(property.Name);
                if (info == null)
                {
                    throw new InvalidOperationException(string.Format("The type {0} has no property named {1}.", to, property.Name));
                }
                members.Add(new InjectionProperty(property.Name, property.ToValue(info.PropertyType, types)));
            }
            container.RegisterType(from == to ? null : from, to, Name, lifetime, members.ToArray());
        }

        /// <summary>
        /// Finds the constructor whose parameter names are the configured ones, and gives a value for
        /// each parameter in its order.
        /// </summary>
        private object[] ConstructorValues(Type type, UnityConfigurationSection.TypeResolver types)
        {
            var names = constructorParameters.Select(p => p.Name).ToList();
            var ctor = type.GetConstructors().FirstOrDefault(c =>
            {
                var ps = c.GetParameters();
                return ps.Length == names.Count && ps.All(p => names.Contains(p.Name));
            });
            if (ctor == null)
            {
                throw new InvalidOperationException(string.Format("The type {0} has no constructor with the parameters {1}.", type, string.Join(", ", names)));
            }
            return ctor.GetParameters()
                .Select(p => constructorParameters.First(c => c.Name == p.Name).ToValue(p.ParameterType, types))
                .ToArray();
        }
    }

    /// <summary>A constructor parameter or property: a literal value, or a dependency to resolve.</summary>
    public class ParameterElement
    {
        public string Name { get; private set; }

        public string Value { get; private set; }

        public string TypeName { get; private set; }

        public string TypeConverterTypeName { get; private set; }

        public string DependencyName { get; private set; }

        public string DependencyTypeName { get; private set; }

        public bool IsDependency { get; private set; }

        internal static ParameterElement Load(XElement e)
        {
            var parameter = new ParameterElement
            {
                Name = UnityConfigurationSection.Attr(e, "name"),
                Value = UnityConfigurationSection.Attr(e, "value"),
                TypeName = UnityConfigurationSection.Attr(e, "parameterType") ?? UnityConfigurationSection.Attr(e, "type"),
                DependencyName = UnityConfigurationSection.Attr(e, "dependencyName"),
                DependencyTypeName = UnityConfigurationSection.Attr(e, "dependencyType"),
                TypeConverterTypeName = UnityConfigurationSection.Attr(e, "typeConverter")
            };
            parameter.IsDependency = parameter.Value == null;
            foreach (var child in e.Elements())
            {
                switch (child.Name.LocalName)
                {
                    case "value":
                        parameter.IsDependency = false;
                        parameter.Value = UnityConfigurationSection.Attr(child, "value");
                        parameter.TypeConverterTypeName = UnityConfigurationSection.Attr(child, "typeConverter") ?? parameter.TypeConverterTypeName;
                        break;
                    case "dependency":
                        parameter.IsDependency = true;
                        parameter.DependencyName = UnityConfigurationSection.Attr(child, "name");
                        parameter.DependencyTypeName = UnityConfigurationSection.Attr(child, "type");
                        break;
                }
            }
            return parameter;
        }

        internal object ToValue(Type targetType, UnityConfigurationSection.TypeResolver types)
        {
            if (IsDependency)
            {
                return new ResolvedParameter(types.Resolve(DependencyTypeName) ?? targetType, DependencyName);
            }
            return ValueConversion.Convert(Value, types.Resolve(TypeName) ?? targetType, types.Resolve(TypeConverterTypeName));
        }
    }

    internal static class ValueConversion
    {
        /// <summary>
        /// Converts configured text to the target type, with the named TypeConverter when one is given.
        /// </summary>
        public static object Convert(string value, Type targetType, Type converterType)
        {
            if (value == null || targetType == typeof(string) || targetType == typeof(object))
            {
                return value;
            }
            var converter = converterType != null
                ? (TypeConverter)Activator.CreateInstance(converterType)
                : TypeDescriptor.GetConverter(targetType);
            return converter.ConvertFromString(null, CultureInfo.InvariantCulture, value);
        }
    }
}
