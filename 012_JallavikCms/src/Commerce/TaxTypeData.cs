using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Tax type search criteria
    /// </summary>
    [Serializable]
    [DataContract]
    public class TaxTypeCriteria : Criteria<TaxTypeProperty>
    {
        /// <summary>
        /// The default sort is by id ascending.
        /// </summary>
        public TaxTypeCriteria() : this(TaxTypeProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        /// <summary>
        /// Passes the chosen sort field and direction to the base criteria.
        /// </summary>
        public TaxTypeCriteria(TaxTypeProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Tax type information. 
    /// </summary>
    [Serializable]
    public class TaxTypeData
    {
        /// <summary>
        /// Zero means the type has not been saved yet.
        /// </summary>
        private long _id;
        private string _name;
        /// <summary>
        /// The precedence is stored without any check of its range or uniqueness.
        /// </summary>
        private int _precedence;

        /// <summary>
        /// Initializes a new instance of the TaxTypeData class.
        /// </summary>
        public TaxTypeData()
        {}

        /// <summary>
        /// Initializes a new instance of the TaxTypeData class.
        /// </summary>
        /// <param name="name">Name of the taxation type</param>
        /// <param name="precedence">Precedence order</param>
        public TaxTypeData(string name, int precedence)
            : this(name, precedence, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the TaxTypeData class.
        /// </summary>
        /// <param name="name">Name of the taxation type</param>
        /// <param name="precedence">Precedence order</param>
        /// <param name="id">Id of the taxation type</param>
        public TaxTypeData(string name, int precedence, long id)
        {
            // All values are stored without checks.
            this._name = name;
            this._precedence = precedence;
            this._id = id;
        }

        /// <summary>
        /// Returns or sets the id of the tax_type_tbl.
        /// </summary>
        public long Id { get { return this._id; } set { this._id = value; } }

        /// <summary>
        /// Returns or sets the name of the tax_type_tbl.
        /// </summary>
        public string Name { get { return this._name; } set { this._name = value; } }

        /// <summary>
        /// Returns or sets the precedence order of the taxation.
        /// </summary>
        public int Precedence { get { return this._precedence; } set { this._precedence = value; } }
    }
}
