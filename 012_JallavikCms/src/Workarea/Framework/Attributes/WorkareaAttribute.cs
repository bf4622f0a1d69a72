/*
 * A property-level attribute that carries a localization key, flags named DisplayInGrid, Viewable,
 * Editable, Searchable and Password, and a data type. Values are fixed by whichever constructor is
 * used and are exposed only through read-only properties. Each overload assigns just the fields it
 * takes, and the rest keep their field defaults.
 */
using System;

namespace Jallavik.Cms.Workarea.Framework.Attributes
{
    /// <summary>
    /// At most one per property, and it is not inherited by overriding properties.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = false)]
    public class WorkareaAttribute : Attribute
    {
        /// <summary>
        /// Password defaults to false. The other four flags default to true and the data type to
        /// string, so overloads that omit them leave these defaults in place.
        /// </summary>
        protected bool _password;
        protected string _localization = "";
		protected bool _displayInGrid = true;
        protected bool _viewable = true;
        protected bool _editable = true;
        protected bool _searchable = true;
        protected Type _dataType = typeof(string);
        
        /// <summary>
        /// Example: [Workarea("key")] gives DisplayInGrid, Viewable, Editable and Searchable true,
        /// Password false and DataType typeof(string).
        /// </summary>
        public WorkareaAttribute(string localization)
        {
            _localization = localization;
        }

        /// <summary>
        /// Keeps every flag at its default and only replaces the data type.
        /// </summary>
        public WorkareaAttribute(string localization, Type dataType) 
        {
            _localization = localization;
            _dataType = dataType;
        }

        /// <summary>
        /// Password stays false and DataType stays string with this overload.
        /// </summary>
        public WorkareaAttribute(string localization, bool displayInGrid, bool viewable, bool editable, bool searchable)
        {
            _localization = localization;
			_displayInGrid = displayInGrid;
            _viewable = viewable;
            _editable = editable;
            _searchable = searchable;
        }
        
        public WorkareaAttribute(string localization, bool displayInGrid, bool viewable, bool editable, bool searchable, bool password)
        {
            _localization = localization;
			_displayInGrid = displayInGrid;
            _viewable = viewable;
            _editable = editable;
            _searchable = searchable;
            _password = password;
        }

        /// <summary>
        /// This is the only overload that sets every field.
        /// </summary>
        public WorkareaAttribute(string localization, bool displayInGrid, bool viewable, bool editable, bool searchable, bool password, Type dataType)
        {
            _localization = localization;
			_displayInGrid = displayInGrid;
            _viewable = viewable;
            _editable = editable;
            _searchable = searchable;
            _password = password;
            _dataType = dataType;
        }

        public string Localization
        {
            get { return _localization; }
        }

        public bool DisplayInGrid
        {
            get { return _displayInGrid; }
        }

        public bool Viewable
        {
            get { return _viewable; }
        }

        public bool Editable
        {
            get { return _editable ; }
        }

        public bool Searchable
        {
            get { return _searchable; }
        }

        public bool Password
        {
            get { return _password; }
        }

        public Type DataType
        {
            get { return _dataType; }
        }
    }
}
