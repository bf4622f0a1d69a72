using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Tax Class search criteria
    /// </summary>
    [Serializable]
    public class TaxClassCriteria: Criteria<TaxClassProperty>
    {
        /// <summary>
        /// Initializes a new instance of the TaxClassCriteria class.
        /// </summary>
        public TaxClassCriteria() { }

        /// <summary>
        /// Initializes a new instance of the TaxClassCriteria class.
        /// </summary>
        public TaxClassCriteria(TaxClassProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Taxation classification information.
    /// </summary>
    [Serializable]
    public class TaxClassData
    {
        /// <summary>
        /// Zero means the class has not been saved yet.
        /// </summary>
        private long _id;
        /// <summary>
        /// Name starts as null when the parameterless constructor is used.
        /// </summary>
        private string _name;
        
        /// <summary>
        /// Initializes a new instance of the TaxClassData class.
        /// </summary>
        public TaxClassData()
        { }

        /// <summary>
        /// Initializes a new instance of the TaxClassData class.
        /// </summary>
        /// <param name="name">Name of the taxation</param>
        public TaxClassData(string name)
            : this(name, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the TaxClassData class.
        /// </summary>
        /// <param name="name">Name of the taxation</param>
        /// <param name="id">Id of the tax</param>
        public TaxClassData(string name, long id)
        {
            // The name is not checked, so null or empty names are accepted.
            this._name = name;
            this._id = id;
        }

        /// <summary>
        /// Returns or sets the id of the tax_class_tbl.
        /// </summary>
        public long Id { get { return this._id; } set { this._id = value; } }

        /// <summary>
        /// Returns or sets the name of the tax_class_tbl.
        /// </summary>
        public string Name { get { return this._name; } set { this._name = value; } }
    }
}
