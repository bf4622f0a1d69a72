/*
 * Carries the settings of one widget type (id, control URL, settings text, active flag, title,
 * button text, localized name and description, and a space scope) as a plain serializable object.
 * Every property reads and writes its backing field directly, with no validation or conversion, so
 * any value, including null or an empty string, is stored as given.
 */
namespace Jallavik.Cms.Widget
{
    using Jallavik.Cms.Personalization;
    using System;

    /// <summary>
    /// Because the type is marked Serializable, the serializers that honour this attribute write
    /// and read the private backing fields, so renaming a field can break previously serialized
    /// data.
    /// </summary>
    [Serializable]
    public class WidgetTypeData
    {
        private long _id;
        private string _controlURL;
        private string _settings;
        /// <summary>
        /// Starts false until assigned.
        /// </summary>
        private bool _active;
        private string _title;
        private string _buttonText;
        private string _localizedName;
        private string _localizedDescription;
        private WidgetSpaceScope _scope;
        /// <summary>
        /// Defaults to 0 until assigned.
        /// </summary>
        public long ID
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }
        /// <summary>
        /// The control URL, settings and text fields all start null, not empty, until assigned.
        /// </summary>
        public string ControlURL
        {
            get
            {
                return _controlURL;
            }
            set
            {
                _controlURL = value;
            }
        }
        public string Settings
        {
            get
            {
                return _settings;
            }
            set
            {
                _settings = value;
            }
        }
        public bool Active
        {
            get
            {
                return _active;
            }
            set
            {
                _active = value;
            }
        }
        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
            }
        }
        public string ButtonText
        {
            get
            {
                return _buttonText;
            }
            set
            {
                _buttonText = value;
            }
        }
        public string LocalizedName
        {
            get
            {
                return _localizedName;
            }
            set
            {
                _localizedName = value;
            }
        }
        public string LocalizedDescription
        {
            get
            {
                return _localizedDescription;
            }
            set
            {
                _localizedDescription = value;
            }
        }
        /// <summary>
        /// Holds a Jallavik.Cms.Personalization.WidgetSpaceScope value. Until it is assigned, it is
        /// the enum's default member.
        /// </summary>
        public WidgetSpaceScope Scope
        {
            get
            {
                return _scope;
            }
            set
            {
                _scope = value;
            }
        }

        /// <summary>
        /// Sets nothing, so an instance starts with every field at its type default, and callers
        /// must fill the properties themselves.
        /// </summary>
        public WidgetTypeData()
        {
        }        
    }
}
