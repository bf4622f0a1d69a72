/*
 * Defines serializable records for widget storage. dataStore holds one named property whose Value
 * is typed object, so a list of them is written through PBXmlSerializer with each value's type
 * passed as an extra type. Each type is saved both as a full name and as an assembly-qualified
 * name for resolving later. WidgetListContainerData and WidgetListData load their child arrays
 * lazily from models obtained from ObjectFactory, so a container reaches its widgets through two
 * on-demand loads. GlobalWidgetPropertySettings stores one property value with a similar pair of
 * type names.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Widget.Serialization;
using System.Xml.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Widget
{
    /// <summary />
    [Serializable]
    public class dataStore
    {
        /// <summary />
        [XmlElement("Property")]
        public string Property;
        
        /// <summary />
        [XmlElement("Value")]
        public Object Value;
        
        /// <summary />
        [XmlElement("TypeName")]
        public string TypeName;
        
        /// <summary />
        [XmlElement("AssemblyAndType")]
        public string AssemblyAndType;

        /// <summary />
        [XmlIgnore]
        public Type Type
        {
            get
            {
                Type result = null;
                try
                {
                    // A name without an assembly is looked up only in the calling assembly and
                    // mscorlib. If that lookup returns null, the assembly-qualified name is tried
                    // next.
                    result = Type.GetType(TypeName);
                    if (result == null)
                    {
                        result = Type.GetType(AssemblyAndType);
                    }
                }
                catch
                {
                    // Handle version stripping errors
                    System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex("Version(.+?), ");
                    TypeName = r.Replace(TypeName, "");
                    result = Type.GetType(TypeName);
                }
                return result;
            }
            set
            {
                // Stores FullName for the first lookup and the assembly-qualified name as the
                // fallback.
                TypeName = value.FullName;
                AssemblyAndType = value.AssemblyQualifiedName;
            }
        }

        /// <summary />
        public static List<dataStore> Deserialize(string xmlSettings, Type[] additionalTypes)
        {
            try
            {
                return PBXmlSerializer.DeserializeObject<List<dataStore>>(additionalTypes, xmlSettings);
            }
            catch
            {
                // Any failure, including malformed XML, gives an empty list. Callers therefore
                // cannot tell bad input apart from having no settings.
                return new List<dataStore>();
            }
        }

        /// <summary />
        public static string Serialize(List<dataStore> Settings)
        {
            // Create a list of types for the widget's serialization context
            List<Type> additionalTypes = new List<Type>();

            // Populate the list with unique types from the settings
            foreach (dataStore data in Settings)
            {
                // Each item's Type getter resolves the type again from its stored names. Only the
                // first occurrence of each type is kept.
                if (!additionalTypes.Contains(data.Type))
                {
                    additionalTypes.Add(data.Type);
                }
            }
            // The distinct value types become extra types, so each object Value can be written
            // with its runtime type. Because PBXmlSerializer sorts them, the same set in any order
            // reuses one cached serializer.
            return PBXmlSerializer.SerializeObject<List<dataStore>>(additionalTypes.ToArray(), Settings);
        }
    }

    /// <summary />
    [Serializable]
    public class WidgetListContainerData
    {
        /// <summary />
        public long ID;

        /// <summary />
        private WidgetListData[] _lists;

        /// <summary />
        public WidgetListData[] Lists
        {
            get
            {
                if (_lists == null)
                {
                    // Loads once from the list model and keeps the array. Setting Lists to null
                    // makes the next read load again. XML serialization reads this public
                    // property, so it also triggers the load.
                    _lists = ObjectFactory.GetWidgetListModel().FindAll(this.ID);
                }
                return _lists;
            }
            set
            {
                _lists = value;
            }
        }

        /// <summary />
        public long Dummy;

        /// <summary />
        public System.Nullable<Guid> AnonymousId;
    }

    /// <summary />
    [Serializable]
    public class WidgetListData
    {
        /// <summary />
        public long ID;
        
        /// <summary />
        public long ContainerID;

        /// <summary />
        private WidgetData[] _widgets;

        /// <summary />
        public WidgetData[] Widgets
        {
            get
            {
                if (_widgets == null)
                {
                    // Loads once from the widget model by this list's ID. Assigning an array, or
                    // null, replaces or resets the cached array.
                    _widgets = ObjectFactory.GetWidgetModel().FindAll(this.ID);
                }
                return _widgets;
            }
            set
            {
                _widgets = value;
            }
        }
    }

    /// <summary />
    [Serializable]
    public class GlobalWidgetPropertySettings
    {
        /// <summary />
        public string FullTypeName;
        
        /// <summary />
        public string TypeName;
        
        /// <summary />
        public string PropertyName;
        
        /// <summary />
        public Object value;
        
        /// <summary />
        public GlobalPropertyAttributes Settings;

        /// <summary />
        [XmlIgnore]
        public Type Type
        {
            get
            {
                // TypeName holds only the short Name, unlike dataStore, which stores FullName. The
                // assembly-qualified FullTypeName is the fallback lookup.
                Type result = Type.GetType(TypeName);
                if (result == null)
                {
                    result = Type.GetType(FullTypeName);
                }
                return result;
            }
            set
            {
                TypeName = value.Name;
                FullTypeName = value.AssemblyQualifiedName;
            }
        }
    }
}
