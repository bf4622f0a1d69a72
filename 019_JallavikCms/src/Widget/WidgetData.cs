/*
 * Defines the stored record of a placed widget, a holder for a widget's reflected properties, and
 * the attributes that mark widget properties and classes. WidgetData keeps only identity and
 * layout fields. Its settings are fetched by ID from the widget settings model in ObjectFactory on
 * every call and are not kept on the object. WidgetProperties pairs a PropertyInfo with an
 * IWidgetDataStore attribute. GlobalWidgetData and WidgetDataMember are the two such attributes
 * shown, and each carries a default value.
 */
using Jallavik.Cms.Widget.Serialization;
using System;
using System.Reflection;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Widget
{
    /// <summary />
    [Serializable]
    [XmlTypeAttribute(Namespace = "PW")]
    [XmlRoot(Namespace = "PW")]
    public class WidgetData
    {
        /// <summary />
        public long ID;

        /// <summary />
        public string ControlURL;

        /// <summary />
        public long ColumnID;

        /// <summary />
        public long Order;

        /// <summary />
        public bool Minimized;

        /// <summary />
        public bool GetSettings(string key, out string value)
        {
            // Returns the model's found flag and passes the model's value out unchanged.
            return ObjectFactory.GetWidgetSettingsModel().Get(this.ID, key, out value);
        }

        /// <summary />
        public Dictionary<string, string> GetAllSettings()        
        {
            IWidgetSettingsModel wDM = ObjectFactory.GetWidgetSettingsModel();
            // Each call fetches the model again; nothing is cached on this object.
            return wDM.FindAll(this.ID);
        }

        /// <summary />
        public virtual string Settings
        {
            get
            {
                string result;
                // "[default]" is the same text as WidgetSettingsHelper.DefaultSettingsKey. When
                // the model reports no entry under it, the getter returns an empty string instead
                // of null.
                if (ObjectFactory.GetWidgetSettingsModel().Get(this.ID, "[default]", out result))
                {
                    return result;
                }
                else
                {
                    return "";
                }
            }
            set
            {
                // Every assignment throws. Settings can only be read back through the model by ID.
                throw new Exception("Settings property not setable.");
            }
        }
    }

    /// <summary />
    public class WidgetProperties
    {
        /// <summary />
        public List<Type> Types;
        
        /// <summary />
        public List<PropertyData> PropertyList;
        
        /// <summary />
        public WidgetProperties()
        {
            Types = new List<Type>();
            
            PropertyList = new List<PropertyData>();
        }

        /// <summary />
        public List<PropertyData> FilterByType(Type AttributeType)
        {
            // Matches the attribute's exact runtime type, so attributes derived from AttributeType
            // are not returned. Every entry needs a non-null propertyAttribute, because GetType is
            // called on it.
            return PropertyList.FindAll(delegate(PropertyData pd)
            {
                return pd.propertyAttribute.GetType() == AttributeType;
            });
        }

        /// <summary />
        public class PropertyData
        {
            /// <summary />
            public PropertyInfo propertyInfo;
            
            /// <summary />
            public IWidgetDataStore propertyAttribute;

            /// <summary />
            public PropertyData(PropertyInfo propertyInfo, IWidgetDataStore propertyAttribute)
            {
                this.propertyInfo = propertyInfo;
                this.propertyAttribute = propertyAttribute;
            }
        }
    }

    /// <summary />
    [AttributeUsage(AttributeTargets.Property)]
    public class GlobalWidgetData : Attribute, IWidgetDataStore
    {
        /// <summary />
        protected object _defaultvalue;
        
        /// <summary />
        protected GlobalPropertyAttributes _propsettings;

        /// <summary />
        public object getDefault
        {
            get
            {
                // Reads the same field as DefaultValue, but without a setter.
                return _defaultvalue;
            }
        }

        /// <summary />
        public object DefaultValue
        {
            get
            {
                return _defaultvalue;
            }
            // Lets the default be given as a named argument where the attribute is applied.
            set
            {
                _defaultvalue = value;
            }
        }

        /// <summary />
        public GlobalPropertyAttributes PropertySettings
        {
            get
            {
                return _propsettings;
            }
            set
            {
                _propsettings = value;
            }
        }

        /// <summary />
        public GlobalWidgetData()
        {
            
        }
     
        /// <summary />
        public GlobalWidgetData(object Default)
        {
            // Without this constructor the default stays null.
            _defaultvalue = Default;
        }
    }

    /// <summary />
    [AttributeUsage(AttributeTargets.Property)]
    public class WidgetDataMember : Attribute, IWidgetDataStore
    {
        /// <summary />
        protected object _defaultvalue;
        /// <summary />
        protected string _xmlpath = "";

        /// <summary />
        public object getDefault
        {
            get
            {
                // Reads the same field the constructors fill. It stays null when the parameterless
                // constructor is used.
                return _defaultvalue;
            }
        }

        /// <summary />
        public string getXmlPath
        {
            get
            {
                // Empty unless the two-argument constructor supplied a path.
                return _xmlpath;
            }
        }

        /// <summary />
        public WidgetDataMember()
        {
        }

        /// <summary />
        public WidgetDataMember(object Default)
        {
            _defaultvalue = Default;
        }

        /// <summary />
        public WidgetDataMember(object Default, string XmlPath)
        {
            _defaultvalue = Default;
            _xmlpath = XmlPath;
        }
    }

    /// <summary />
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class Searchable : Attribute
    {
        /// <summary />
        public Searchable()
        {

        }
    }
}
