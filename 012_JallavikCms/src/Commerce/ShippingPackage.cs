using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Shipping package search criteria.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PackageCriteria : Criteria<PackageProperty>
    {
        /// <summary>
        /// Searches are ordered by id ascending unless stated otherwise.
        /// </summary>
        public PackageCriteria()
            : this(PackageProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        /// <summary>
        /// Lets the caller choose the sort field and direction.
        /// </summary>
        public PackageCriteria(PackageProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Shipping Package information - used to create shipping packages
    /// </summary>
    [Serializable]
    public class PackageData
    {
        /// <summary>
        /// Zero means the package has not been saved yet; the shorter constructor passes 0.
        /// </summary>
        private long _id;
        /// <summary>
        /// Dimensions and weight start as zero-valued objects, but the constructors may replace
        /// them with null.
        /// </summary>
        private Dimensions _dimensions = new Dimensions();
        private Weight _maxWeight = new Weight();
        /// <summary>
        /// Name starts empty rather than null.
        /// </summary>
        private string _name = string.Empty;
        /// <summary>
        /// Initializes a new instance of the PackageData class
        /// </summary>
        public PackageData() { }

        /// <summary>
        /// Initializes a new instance of the PackageData class
        /// </summary>
        /// <param name="name">The name of the package</param>
        /// <param name="dimensions">The dimensions of the package</param>
        /// <param name="maxWeight">Maximum weight allowed for the package. 
        /// This weight also accounts for the package material's weight(cardboard, getting the package to stay together)</param>
        public PackageData(string name, Dimensions dimensions, Weight maxWeight)
            : this(name, dimensions, maxWeight, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the PackageData class
        /// </summary>
        /// <param name="name">The name of the package</param>
        /// <param name="dimensions">The dimensions of the package</param>
        /// <param name="maxWeight">Maximum weight allowed for the package. 
        /// This weight also accounts for the package material's weight(cardboard, getting the package to stay together)</param>
        /// <param name="id">The Id of the package</param>
        public PackageData(string name, Dimensions dimensions, Weight maxWeight, long id)
        {
            // Assigns through the properties, which store the values without checks, so null
            // dimensions or weight are kept as given.
            this.Id = id;
            this.Name = name;
            // The given Dimensions object is kept by reference and is not copied.
            this.Dimensions = dimensions;
            this.MaxWeight = maxWeight;
        }

        /// <summary>
        /// Gets or sets the unique id of the package
        /// </summary>
        public long Id { get { return this._id; } set { this._id = value; } }

        /// <summary>
        /// Gets or sets the name of the package
        /// </summary>
        public String Name { get { return this._name; } set { this._name = value; } }

        /// <summary>
        /// Gets or sets the dimensions of the package
        /// </summary>
        public Dimensions Dimensions { get { return this._dimensions; } set { this._dimensions = value; } }

        /// <summary>
        /// Gets or sets the maximum weight allowed for the package. This weight also accounts for the package material's weight(cardboard, getting the package to stay together)
        /// </summary>
        public Weight MaxWeight { get { return this._maxWeight; } set { this._maxWeight = value; } }
    }
}
